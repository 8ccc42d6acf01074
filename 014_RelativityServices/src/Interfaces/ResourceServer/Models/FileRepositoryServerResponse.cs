/*
 * Describes a file repository server as read back, with type, audit fields, meta and actions
 * around the editable values. FileRepositoryServerRequest copies name, visibility, UNC path,
 * keywords and notes. It copies the credentials identifier only when that is present and not
 * Secured; everything else is output only.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class FileRepositoryServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveUncPath, IHaveIsVisible, IHaveDisplayableFileAccessCredentials, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }

		public string UncPath { get; set; }

		public bool IsVisible { get; set; }

		public Securable<DisplayableObjectIdentifier> FileAccessCredentials { get; set; }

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
