namespace Relativity.Services.Interfaces.InstanceSetting.Model
{
	using System;

	using Relativity.Services.Interfaces.Shared.Models;

	/// <summary>
	/// Services output class for instance settings.
	/// </summary>
	public class InstanceSettingResponse : DisplayableObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the instance setting section.
		/// </summary>
		public string Section { get; set; }

		/// <summary>
		/// Gets or sets the instance setting machine name.
		/// </summary>
		public string Machine { get; set; }

		/// <summary>
		/// Gets or sets the instance setting value.
		/// </summary>
		public string Value { get; set; }

		/// <summary>
		/// Gets or sets the instance setting initial value.
		/// </summary>
		public string InitialValue { get; set; }

		/// <summary>
		/// Gets or sets the instance setting description.
		/// </summary>
		public string Description { get; set; }

		/// <summary>
		/// Gets or sets the instance setting value type.
		/// </summary>
		public InstanceSettingValueTypeEnum ValueType { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the instance setting is encrypted.
		/// </summary>
		public bool Encrypted { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }

		/// <summary>
		/// Gets or sets the create date and time of the Instance Setting.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that created the Instance Setting.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets or sets the date and time that the Instance Setting was last modified on.
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that last modified the Instance Setting.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }
	}
}
