/*
 * A field reference whose Secure method zeroes ArtifactID and ViewFieldID, empties Name and gives
 * Guids a fresh empty list.
 */
namespace Relativity.Services.Batching
{
	using System;
	using System.Collections.Generic;

	using Relativity.Services.Field;
	using Relativity.Services.Objects.DataContracts;

	public class SecurableField : Relativity.Services.Field.FieldRef, ISecurableArtifact
	{
		public bool IsSecured { get; set; }

		public void Secure()
		{
			this.ArtifactID = 0;
			this.Guids = new List<Guid>();
			this.Name = string.Empty;
			this.ViewFieldID = 0;
		}
	}
}
