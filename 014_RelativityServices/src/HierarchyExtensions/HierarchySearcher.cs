/*
 * Indexes a flat sequence of items by id and by parent id once, then answers root, child and
 * parent queries by key lookup. Roots are the items whose parent id equals default(TProperty),
 * such as null for reference ids or 0 for int ids.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.HierarchyExtensions
{
	internal class HierarchySearcher<T, TProperty> : IHierarchySearcher<T>
	{
		private readonly Func<T, TProperty> _idProperty;
		private readonly Func<T, TProperty> _parentIdProperty;
		private readonly ILookup<TProperty, T> _groupedByParent;
		private readonly ILookup<TProperty, T> _groupedById;

		internal HierarchySearcher(IEnumerable<T> items, Func<T, TProperty> idProperty, Func<T, TProperty> parentIdProperty)
		{
			if (items == null)
			{
				throw new ArgumentNullException(nameof(items), $"{nameof(items)} is null.");
			}

			if (idProperty == null)
			{
				throw new ArgumentNullException(nameof(idProperty), $"{nameof(idProperty)} is null.");
			}

			if (parentIdProperty == null)
			{
				throw new ArgumentNullException(nameof(parentIdProperty), $"{nameof(parentIdProperty)} is null.");
			}

			_idProperty = idProperty;
			_parentIdProperty = parentIdProperty;
			//grouping the items by key for faster lookup
			_groupedByParent = items.ToLookup(parentIdProperty);
			// Both lookups are built here, so later changes to the source aren't seen, and a lazy
			// source is enumerated twice.
			_groupedById = items.ToLookup(idProperty);
		}

		/// <summary>
		/// A missing key yields an empty sequence, so when no items are roots the result is simply
		/// empty.
		/// </summary>
		public IEnumerable<T> GetAllRoots() => _groupedByParent[default(TProperty)];

		public IEnumerable<T> GetChildren(T parent)
		{
			if (Equals(parent, null))
			{
				throw new ArgumentNullException(nameof(parent), $"{nameof(parent)} cannot be null");
			}
			// Children are the items whose parent id equals this item's id, so an item whose
			// parent id is its own id appears among its own children.
			var parentId = _idProperty(parent);
			return _groupedByParent[parentId];
		}

		public T GetItemsParent(T item)
		{
			if (Equals(item, null))
			{
				throw new ArgumentNullException(nameof(item), $"{nameof(item)} cannot be null");
			}

			var parentId = _parentIdProperty(item);
			// SingleOrDefault returns default(T) when no item has that id and throws when more
			// than one does.
			return _groupedById[parentId].SingleOrDefault();
		}
	}
}
