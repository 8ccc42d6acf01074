namespace Relativity.Services.Permission
{
	using System;

	/// <summary>
	/// The artifact type a permission applies to. Two identifiers are equal when their IDs are.
	/// </summary>
	public class ArtifactTypeIdentifier : IEquatable<ArtifactTypeIdentifier>
	{
		public int ID { get; set; }

		public bool Equals(ArtifactTypeIdentifier other)
		{
			return other != null && this.ID == other.ID;
		}

		public override bool Equals(object obj)
		{
			return this.Equals(obj as ArtifactTypeIdentifier);
		}

		public override int GetHashCode()
		{
			return this.ID;
		}
	}
}
