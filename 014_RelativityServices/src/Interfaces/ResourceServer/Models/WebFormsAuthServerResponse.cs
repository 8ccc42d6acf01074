/*
 * Describes one web forms-auth server as returned by the service. It adds to the inherited
 * identity the type, status, URL, load-balancing switch, redirection failure figures, current user
 * count, version, keywords, notes, audit stamps, metadata and actions.
 */
namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Interfaces.Shared.Models;
	using Relativity.Services.ResourceServer.Models.Interfaces;
	using Action = Relativity.Services.Interfaces.Shared.Models.Action;

	public class WebFormsAuthServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveUrl, IHaveIsUserLoadBalancingEnabled, IHaveFailedRedirectionAttemptCount, IHaveLastRedirectFailedOn, IHaveCurrentUserCount, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }

		public DisplayableObjectIdentifier Status { get; set; }

		public string Url { get; set; }

		/// <summary>
		/// Copied back by WebFormsAuthServerRequest together with Url.
		/// </summary>
		public bool IsUserLoadBalancingEnabled { get; set; }

		public int FailedRedirectionAttemptCount { get; set; }

		/// <summary>
		/// Nullable, so a server with no recorded failed redirect can report null here.
		/// FailedRedirectionAttemptCount, by contrast, is a plain int that defaults to zero.
		/// </summary>
		public DateTime? LastRedirectFailedOn { get; set; }

		public int CurrentUserCount { get; set; }

		public string Version { get; set; }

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
