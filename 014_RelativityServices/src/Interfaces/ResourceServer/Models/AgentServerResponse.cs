namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;
	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	/// <summary>
	/// Response used by the agent server service.
	/// </summary>
	public class AgentServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveTemporaryDirectory, IHaveWindowsServiceStatus, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		/// <summary>
		/// Gets or sets the type.
		/// </summary>
		/// <value>
		/// The type.
		/// </value>
		public DisplayableObjectIdentifier Type { get; set; }
		
		/// <summary>
		/// Gets or sets the status.
		/// </summary>
		/// <value>
		/// The status.
		/// </value>
		public DisplayableObjectIdentifier Status { get; set; }
		
		/// <summary>
		/// Gets or sets the version.
		/// </summary>
		/// <value>
		/// The version.
		/// </value>
		public string Version { get; set; }
		
		/// <summary>
		/// Gets or sets the temporary directory.
		/// </summary>
		/// <value>
		/// The temporary directory.
		/// </value>
		public string TemporaryDirectory { get; set; }
		
		/// <summary>
		/// Gets or sets the windows service status.
		/// </summary>
		/// <value>
		/// The windows service status.
		/// </value>
		public string WindowsServiceStatus { get; set; }
		
		/// <summary>
		///   <para>
		///Gets or sets the keywords.
		///  </para>
		/// </summary>
		/// <value>
		///   <para>
		/// The keywords.
		///  </para>
		/// </value>
		public string Keywords { get; set; }

		/// <summary>
		///   <para>
		///Gets or sets the notes.
		///  </para>
		/// </summary>
		/// <value>
		///   <para>
		/// The notes.
		///  </para>
		/// </value>
		public string Notes { get; set; }
		
		/// <summary>
		/// Gets or sets the date and time when the object was created.
		/// </summary>
		/// <value>
		/// The date and time when the object was created.
		/// </value>
		public DateTime CreatedOn { get; set; }
		
		/// <summary>
		/// Gets or sets the user that created this object.
		/// </summary>
		/// <value>
		/// The user that created this object.
		/// </value>
		public DisplayableObjectIdentifier CreatedBy { get; set; }
		
		/// <summary>
		/// Gets or sets the user that last modified this object.
		/// </summary>
		/// <value>
		/// The user that last modified this object.
		/// </value>
		public DisplayableObjectIdentifier LastModifiedBy { get; set; }
		
		/// <summary>
		/// Gets or sets the date and time when the object was last modified.
		/// </summary>
		/// <value>
		/// The date and time when the object was last modified.
		/// </value>
		public DateTime LastModifiedOn { get; set; }
		
		/// <summary>
		/// Gets or sets the metadata returned for all objects.
		/// </summary>
		/// <value>
		/// The metadata returned for all objects.
		/// </value>
		public Meta Meta { get; set; }
		
		/// <summary>
		/// Gets or sets the actions.
		/// </summary>
		/// <value>
		/// The actions.
		/// </value>
		public List<Action> Actions { get; set; }
	}
}
