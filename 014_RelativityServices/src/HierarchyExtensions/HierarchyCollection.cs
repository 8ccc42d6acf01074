/*
 * Holds the root nodes of a hierarchy as a read-only list. It computes the depth-first flattening
 * of every root's subtree once, on first request, and reuses it afterwards.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Relativity.Services.HierarchyExtensions
{
	/// <summary>This extends IReadOnlyList<T> and Memoizes the flattened results for expensive
	/// reflection methods.</summary>
	public class HierarchyCollection<T> : ReadOnlyCollection<HierarchyNode<T>>, IHierarchyCollection<T>
	{
		private readonly Lazy<IReadOnlyList<HierarchyNode<T>>> _flattened;

		/// <summary>
		/// The input is copied into a new list, so later changes to the source sequence don't show
		/// in this collection.
		/// </summary>
		public HierarchyCollection(IEnumerable<HierarchyNode<T>> hierarchy) : base(hierarchy.ToList())
		{
			_flattened = new Lazy<IReadOnlyList<HierarchyNode<T>>>(
				() => this.SelectMany(o => o.GetFlatChildren()).ToList());
		}

		public IReadOnlyList<HierarchyNode<T>> GetFlatChildren() => _flattened.Value;

		/// <summary>
		/// Builds a new payload list on each call, although the node list it reads from is cached.
		/// </summary>
		public IReadOnlyList<T> GetAllItems() => GetFlatChildren().Select(o => o.Node).ToList();
	}
}
