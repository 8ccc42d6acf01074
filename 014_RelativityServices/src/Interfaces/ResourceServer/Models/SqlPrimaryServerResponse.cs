/*
 * Describes a primary SQL server as read back. SqlPrimaryServerRequest copies friendly name,
 * visibility, status, BCP path, workspace upgrade limit, keywords and notes. Type, version, audit
 * fields, meta and actions are output only.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class SqlPrimaryServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveDisplayableStatus, IHaveVersion, IHaveFriendlyName, IHaveIsVisible, IHaveBcpPath, IHaveWorkspaceUpgradeLimit, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{

		public DisplayableObjectIdentifier Type { get; set; }

		public string FriendlyName { get; set; }

		public bool IsVisible { get; set; }

		/// <summary>
		/// Status is the only field the request reshapes, by wrapping it in a new ObjectIdentifier;
		/// strings and numbers are assigned as they are.
		/// </summary>
		public DisplayableObjectIdentifier Status { get; set; }

		public string BcpPath { get; set; }

		public int WorkspaceUpgradeLimit { get; set; }

		public string Version { get; set; }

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
