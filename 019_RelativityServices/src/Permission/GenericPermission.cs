/*
 * A tree node of named permission settings: each node holds Editable, Selected and an int Value,
 * and Children starts as an empty list, so a new node can be walked without null checks.
 */
namespace Relativity.Services.Permission
{
	using System.Collections.Generic;
	using System.Diagnostics;

	[DebuggerDisplay("{Name} " + nameof(Editable) + ":{" + nameof(Editable) + "} " + nameof(Selected) + ":{" + nameof(Selected) + "}")]
	public class GenericPermission
	{
		public GenericPermission()
		{
			this.Children = new List<GenericPermission>();
		}

		public string Name { get; set; }

		public bool Editable { get; set; }

		public bool Selected { get; set; }

		public int Value { get; set; }

		public List<GenericPermission> Children { get; set; }
	}
}
