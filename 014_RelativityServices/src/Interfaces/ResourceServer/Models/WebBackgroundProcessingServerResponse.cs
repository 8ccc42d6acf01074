/*
 * Describes one web background processing server as returned by the service. Beside the shared
 * identity, type, status, version, keywords, notes, audit stamps, metadata and actions, it also
 * reports the state of the server's Windows service.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	public class WebBackgroundProcessingServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveWindowsServiceStatus, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }

		public DisplayableObjectIdentifier Status { get; set; }

		public string Version { get; set; }

		/// <summary>
		/// Held as free text rather than an enum. WebBackgroundProcessingServerRequest has no
		/// matching field, so this value is lost when a request is built from this response.
		/// </summary>
		public string WindowsServiceStatus { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public DateTime CreatedOn { get; set; }

		public DisplayableObjectIdentifier CreatedBy { get; set; }

		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		public DateTime LastModifiedOn { get; set; }

		public Meta Meta { get; set; }

		public List<Action> Actions { get; set; }
	}
}
