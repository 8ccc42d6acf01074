namespace Relativity.Services.Interfaces.InstanceSetting.Model
{
	/// <summary>
	/// Services input class used to contain necessary fields for API operations concerning instance settings
	/// </summary>
	public class InstanceSettingRequest
	{
		/// <summary>
		/// Gets or sets the instance setting artifact ID.
		/// </summary>
		public int ArtifactID { get; set; }

		/// <summary>
		/// Gets or sets the instance setting name.
		/// </summary>
		public string Name { get; set; }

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
		public InstanceSettingValueTypeEnum? ValueType { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether the instance setting is encrypted.
		/// </summary>
		public bool? Encrypted { get; set; }

		/// <summary>
		/// Gets or sets the keywords that are used to tag the object.
		/// </summary>
		public string Keywords { get; set; }

		/// <summary>
		/// Gets or sets notes containing detailed information about the object.
		/// </summary>
		public string Notes { get; set; }
	}
}
