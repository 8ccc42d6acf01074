/*
 * Gives the fields shared by any resource server as read back: identity from
 * DisplayableObjectIdentifier, plus type, keywords, notes, audit fields, meta and actions.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class ResourceServerResponse : DisplayableObjectIdentifier, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		/// <summary>
		/// Type is present here, but the class does not list IHaveType, so code that reads Type
		/// through that interface does not see this class.
		/// </summary>
		public DisplayableObjectIdentifier Type { get; set; }

		public string Keywords { get; set; }

		public string Notes { get; set; }

		public DateTime CreatedOn { get; set; }

		public DisplayableObjectIdentifier CreatedBy { get; set; }

		public DisplayableObjectIdentifier LastModifiedBy { get; set; }

		public DateTime LastModifiedOn { get; set; }

		public Meta Meta { get; set; }

		public List<global::Relativity.Services.Interfaces.Shared.Models.Action> Actions { get; set; }
	}
}
