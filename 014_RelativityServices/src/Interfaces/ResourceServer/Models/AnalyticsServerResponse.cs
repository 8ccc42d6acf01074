/*
 * Carries an Analytics server as read back, with type, version, Windows service status, audit
 * fields, meta and actions added to the editable values. AnalyticsServerRequest copies only name,
 * operations, URL, username, status, connector limits, keywords and notes from it; everything else
 * is output only.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class AnalyticsServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveWindowsServiceStatus, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }

		public string Url { get; set; }

		public List<DisplayableObjectIdentifier> AnalyticsOperations { get; set; }

		public string RestApiUsername { get; set; }

		public DisplayableObjectIdentifier Status { get; set; }

		public string Version { get; set; }

		public int MaximumConnectors { get; set; }

		public int MaximumTotalConnectors { get; set; }

		public string WindowsServiceStatus { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public DateTime CreatedOn { get; set; }

		public DisplayableObjectIdentifier CreatedBy { get; set; }

		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		public DateTime LastModifiedOn { get; set; }

		public Meta Meta { get; set; }

		/// <summary>
		/// The name is fully qualified because the imported System namespace also has an Action
		/// type, which would make the short name ambiguous.
		/// </summary>
		public List<global::Relativity.Services.Interfaces.Shared.Models.Action> Actions { get; set; }
	}
}
