using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.HierarchyExtensions
{
	/// <summary>
	/// Finds roots and children from the left and right values alone.
	/// </summary>
	internal class NestedSetSearcher<T> : IHierarchySearcher<T> where T : INestedSet
	{
		private readonly T _nullValue;
		private readonly IEnumerable<T> _items;

		public NestedSetSearcher(IEnumerable<T> items)
		{
			if (items == null)
			{
				throw new System.ArgumentNullException(nameof(items), $"{nameof(items)} is null.");
			}

			_nullValue = default(T);
			_items = items;
		}

		/// <summary>
		/// Each root is the first item whose left lies past the previous root's right. For example,
		/// ranges 1..4, 2..3 and 5..6 give roots 1..4 and 5..6.
		/// </summary>
		public IEnumerable<T> GetAllRoots()
		{
			var rightOrdered = _items.OrderBy(o => o.Left);
			T nextParent = rightOrdered.FirstOrDefault();
			// An item equal to default(T) is read as the end, so it stops the walk.
			while (!IsNull(nextParent))
			{
				yield return nextParent;
				// This rescans the ordered items for each root found.
				nextParent = rightOrdered.FirstOrDefault(o => o.Left > nextParent.Right);
			}
		}

		public IEnumerable<T> GetChildren(T parent)
		{
			//This is the nested set model....basically what's going on here is:
			//	  * find all items between the parent's left and right where leaf value is > and < than the parent's left and right
			//		we then order them by ascending leftvalues
			//	  * We take the first item because they are in ascending order and it's guarenteed to be the next child.
			//	  * Finally, we skip past the currently found item because we've found all the children underneath this child item.

			var allChildren = _items.Where(o => o.Left > parent.Left && o.Right < parent.Right).OrderBy(o => o.Left);
			T child = allChildren.FirstOrDefault();
			while (!IsNull(child))
			{
				yield return child;
				child = allChildren.FirstOrDefault(o => o.Left > child.Right);
			}
		}

		public T GetItemsParent(T item)
		{
			// The parent is the nearest enclosing item, the one with the greatest left whose
			// range still contains the item.
			return _items.Where(o => o.Left < item.Left && o.Right > item.Right).OrderByDescending(o => o.Left).FirstOrDefault();
		}

		private bool IsNull(T item)
		{
			return Equals(item, _nullValue);
		}
	}
}
