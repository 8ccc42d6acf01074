/*
 * Describes a cache location server as read back, including capacity, free space and cleanup
 * status alongside the editable fields. CacheLocationServerRequest copies name, visibility, UNC
 * path, keywords and notes. It copies the credentials identifier only when FileAccessCredentials
 * is non-null and not Secured.
 */
using System;
using System.Collections.Generic;
using Relativity.Services.Interfaces.Shared;
using Relativity.Services.Interfaces.Shared.Models;
using Relativity.Services.ResourceServer.Models.Interfaces;

namespace Relativity.Services.Interfaces.ResourceServer.Models
{
	public class CacheLocationServerResponse : DisplayableObjectIdentifier, IHaveType, IHaveUncPath, IHaveIsVisible, IHaveDisplayableFileAccessCredentials, IHaveKeywordsAndNotes, IHaveMetaAndActions, IHaveCreatedAndModified
	{
		public DisplayableObjectIdentifier Type { get; set; }
		public string UncPath { get; set; }

		public bool IsVisible { get; set; }

		/// <summary>
		/// When Secured is true, the request built from this object leaves its credentials null
		/// rather than copying them.
		/// </summary>
		public Securable<DisplayableObjectIdentifier> FileAccessCredentials { get; set; }

		public DisplayableObjectIdentifier CacheLocationCleanUpStatus { get; set; }

		public bool IsDocumentCacheTimeBased { get; set; }

		public int CacheLocationCapacityInGigabytes { get; set; }

		public int CacheLocationFreeSpaceInGigabytes { get; set; }

		public int CacheLocationFreeSpaceInPercents { get; set; }

		/// <summary>
		/// The two thresholds are nullable, unlike the other sizes, so a response can report no
		/// value for them.
		/// </summary>
		public int? CacheLocationUpperThresholdInPercents { get; set; }

		public int? CacheLocationLowerThresholdInPercents { get; set; }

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
