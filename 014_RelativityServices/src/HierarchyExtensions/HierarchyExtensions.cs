using System;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.HierarchyExtensions
{
	/// <summary>
	/// Builds trees from flat lists by ID and parent ID, or from existing left and right values.
	/// </summary>
	public static class HierarchyExtensions
	{
		/// <summary>Transforms objects into an hierarchy using objects that can be compared based on an id and parent id.</summary>
		/// <typeparam name="T">The node payload of the hierarchy</typeparam>
		/// <typeparam name="TProperty">The property of <typeparam name="T">the payload</typeparam> where the id and parent id
		/// relate from.</typeparam>
		/// <param name="allItems">The payload of the hierarchy</param>
		/// <param name="idProperty">The property of the object to compare with the parent id.</param>
		/// <param name="parentIdProperty">The parent property of the object to compare with the id.</param>
		/// <returns>A Hierarchy of items.</returns>
		public static HierarchyCollection<T> AsHierarchy<T, TProperty>(this IEnumerable<T> allItems, Func<T, TProperty> idProperty, Func<T, TProperty> parentIdProperty)
		{
			// Roots are items whose parent ID equals default(TProperty), such as 0 for int or null
			// for a reference type.
			IHierarchySearcher<T> searcher = new HierarchySearcher<T, TProperty>(allItems, idProperty, parentIdProperty);
			return new HierarchyCollection<T>(CreateHierarchy(searcher));
		}

		/// <summary>Creates a nested hierarchy list.  This will return the child items
		/// inside of a nested parent identified by <paramref name="childProperty"/></summary>
		/// <typeparam name="T">The object type containing the list.</typeparam>
		/// <typeparam name="TProperty">The property to compare the id and parent id.</typeparam>
		/// <param name="allItems">All flat items.</param>
		/// <param name="idProperty">The id where <paramref name="parentIdProperty"/> can be compared to.</param>
		/// <param name="parentIdProperty">parentId where the <paramref name="idProperty"/> can be compared to.</param>
		/// <param name="childProperty">Predicate that will retrieve the child items.</param>
		/// <returns>A list of T as defined by the child property if the parent-child relationship is found.</returns>
		public static IEnumerable<T> ToNestedList<T, TProperty>(this IEnumerable<T> allItems, Func<T, TProperty> idProperty,
		                                                   Func<T, TProperty> parentIdProperty, Func<T, TProperty> childProperty) where T : IEnumerable<TProperty>
		{
			// Parents come before their children (depth first); a child is kept when its parent
			// holds the child's childProperty value.
			var searcher = new HierarchySearcher<T, TProperty>(allItems, idProperty, parentIdProperty);
			var nestedList = new List<T>();
			void AddWithChildren(T parent)
			{
				nestedList.Add(parent);
				foreach (T child in searcher.GetChildren(parent).Where(c => parent.Contains(childProperty(c))))
				{
					AddWithChildren(child);
				}
			}

			foreach (T root in searcher.GetAllRoots())
			{
				AddWithChildren(root);
			}

			return nestedList;
		}
		/// <summary>Creates a hierarchy starting from the provided parent node.</summary>
		/// <typeparam name="T">The node payload of the hierarchy.</typeparam>
		/// <typeparam name="TProperty">The property type of the id and parent id to compare.</typeparam>
		/// <param name="allItems">All items from which a comparison will be made.</param>
		/// <param name="parent">The root parent of the hierarchy</param>
		/// <returns>A structurally consistent non-flat hierarchy of nodes.</returns>
		public static HierarchyNode<T> AsHierarchy<T, TProperty>(this IEnumerable<T> allItems, T parent) where T : IHierarchical<TProperty>
		{
			Func<T, TProperty> idProperty = item => item.ItemId;
			Func<T, TProperty> parentIdProperty = item => item.ParentId;
			return AsHierarchy(allItems, parent, idProperty, parentIdProperty);
		}

		/// <summary>
		/// The given parent becomes the root at depth 0. Its left is 1, because numbering starts
		/// from 0.
		/// </summary>
		public static HierarchyNode<T> AsHierarchy<T, TProperty>(this IEnumerable<T> allItems, T parent, Func<T, TProperty> idProperty, Func<T, TProperty> parentIdProperty)
		{
			var searcher = new HierarchySearcher<T, TProperty>(allItems, idProperty, parentIdProperty);
			long dummy = 0;
			long dummy2 = 0;
			return CreateHierarchy(searcher, parent, -1, ref dummy, ref dummy2);
		}

		/// <summary>Transforms objects into an hierarchy using nested-set objects that can be compared with a left and right value.</summary>
		/// <typeparam name="T">The node payload of the hierarchy</typeparam>
		/// <param name="allItems">The payload of the hierarchy</param>
		/// <returns>A Hierarchy of items.</returns>
		public static HierarchyCollection<T> AsHierarchy<T>(this IEnumerable<T> allItems) where T : INestedSet
		{
			IHierarchySearcher<T> searcher = new NestedSetSearcher<T>(allItems);
			return CreateHierarchy(searcher);
		}

		/// <summary>
		/// The roots are numbered one after another. For example, a leaf root takes 1..2 and the
		/// next root starts at 3.
		/// </summary>
		private static HierarchyCollection<T> CreateHierarchy<T>(IHierarchySearcher<T> searcher)
		{
			var returnList = new List<HierarchyNode<T>>();
			var roots = searcher.GetAllRoots();
			long left = 0;
			foreach (T root in roots)
			{
				long rootLeft = left;
				// rootLeft receives the root's right value, and that value is carried on as the
				// next starting point.
				returnList.Add(CreateHierarchy(searcher, root, -1, ref left, ref rootLeft));
				left = rootLeft;
			}

			return new HierarchyCollection<T>(returnList);
		}

		/// <summary>
		/// Assigns depth, left and right in pre-order. For example, a root with two leaf children
		/// gets 1..6 and the leaves get 2..3 and 4..5.
		/// </summary>
		private static HierarchyNode<T> CreateHierarchy<T>(IHierarchySearcher<T> searcher, T parent, int depth, ref long left, ref long right)
		{
			depth++;
			//getting nested-set values
			left++;
			// A leaf ends here, at left + 1, unless it has children that push right further.
			right = left+1;

			var childrenList = new List<HierarchyNode<T>>();
			long newLeft = left;
			var children = searcher.GetChildren(parent);
			foreach (T child in children)
			{
				var tmp = CreateHierarchy(searcher, child, depth, ref left, ref right);
				childrenList.Add(tmp);
				// The next sibling continues from this child's right value, so the ranges never
				// overlap.
				left = right;
			}

			if (childrenList.Any())
			{
				// One extra number closes a parent after its last child's right.
				right++;
			}
			return new HierarchyNode<T>(parent, childrenList, depth, newLeft, right);
		}

	}
}
