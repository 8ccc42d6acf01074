/*
 * Describes one distributed web forms-auth server as returned by the service. It holds the
 * inherited identity plus type, status, version, keywords, notes, creator and modifier with their
 * times, metadata and actions.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	public class WebDistributedFormsAuthServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }

		public DisplayableObjectIdentifier Status { get; set; }

		public string Version { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public DateTime CreatedOn { get; set; }

		public DisplayableObjectIdentifier CreatedBy { get; set; }

		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		public DateTime LastModifiedOn { get; set; }

		public Meta Meta { get; set; }

		/// <summary>
		/// Only Status, Keywords and Notes flow from this object into
		/// WebDistributedFormsAuthServerRequest; this list and the other read-side fields stay
		/// behind.
		/// </summary>
		public List<Action> Actions { get; set; }
	}
}
