namespace Relativity.Services.Interfaces.MassOperation.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared;
	using Relativity.Services.Interfaces.Shared.Models;

	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Object defining the Relativity Module.
	/// </summary>
	public class MassOperationResponse : ObjectIdentifier
	{
		/// <summary>
		/// Gets or sets the Module type.
		/// </summary>
		public MassOperationType Type { get; set; }

		/// <summary>
		/// Gets or sets the name of the Module.
		/// </summary> 
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the object type.
		/// </summary>
		public DisplayableObjectIdentifier ObjectType { get; set; }

		/// <summary>
		/// Gets or sets the URL of the Module.
		/// </summary>
		public string Url { get; set; }

		/// <summary>
		/// Gets or sets the popup height of the custom page displayed in the popup window.
		/// </summary>
		public int PopupHeight { get; set; }

		/// <summary>
		/// Gets or sets the popup width of the custom page displayed in the popup window.
		/// </summary>
		public int PopupWidth { get; set; }

		/// <summary>
		/// Gets or sets the ArtifactID of the Event Handler that holds the code for the Module.
		/// </summary>
		public int EventHandlerID { get; set; }

		/// <summary>
		/// Gets or sets the Class Name associated with .NET Assembly.
		/// </summary>
		public string ClassName { get; set; }

		/// <summary>
		/// Gets or sets the Application Name to display on the Relativity UI.
		/// </summary>
		public string ApplicationName { get; set; }

		/// <summary>
		/// Gets or sets the layout.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> Layout { get; set; }

		/// <summary>
		/// Gets or sets the create date and time of the Module.
		/// </summary>
		public DateTime CreatedOn { get; set; }

		/// <summary>
		/// Gets or sets the user that created the Module.
		/// </summary>
		public DisplayableObjectIdentifier CreatedBy { get; set; }

		/// <summary>
		/// Gets or sets the user that last modified the Module.
		/// </summary>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		/// <summary>
		/// Gets or sets the date and time that the Module was last modified on.
		/// </summary>
		public DateTime LastModifiedOn { get; set; }

		/// <summary>
		/// Gets or sets the meta object that describes the actions taken by the user for the specific user.
		/// </summary>
		public Meta Meta { get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether Relativity should open the module in modal.
		/// </summary>
		public bool OpenInModal { get; set; }

		/// <summary>
		/// Gets or sets the relativity applications attached to the Module.
		/// </summary>
		public SecurableList<DisplayableObjectIdentifier> RelativityApplications { get; set; } = new SecurableList<DisplayableObjectIdentifier>();


		/// <summary>
		/// Gets or sets the list of actions.
		/// </summary>
		public List<Action> Actions { get; set; } = new List<Action>();
	}
}
