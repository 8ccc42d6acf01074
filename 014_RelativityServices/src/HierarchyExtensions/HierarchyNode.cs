/*
 * Wraps one payload in a tree node that knows its children, its parent, its depth and its
 * nested-set left and right bounds. Children are passed into the constructor, which then points
 * each child's parent at the new node, so trees are built from the leaves up. Enumerating a node
 * yields the node itself and then all its descendants depth first; this sequence is computed once
 * and cached. Equality and hashing go by the payload alone, while ordering goes by Left.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Relativity.Services.HierarchyExtensions
{
	public class HierarchyNode<T> : IEnumerable<HierarchyNode<T>>, IEquatable<HierarchyNode<T>>, IEquatable<T>, IComparable<HierarchyNode<T>>, INestedSet
	{
		private readonly T _node;
		private readonly List<HierarchyNode<T>> _childNodes;
		private readonly int _depth;
		private readonly Lazy<IReadOnlyList<HierarchyNode<T>>> _flattened;
		private readonly long _left;
		private readonly long _right;
		/// <summary>
		/// Not readonly because a parent's constructor sets it on each child after the child has
		/// been built; it stays null for a root.
		/// </summary>
		private HierarchyNode<T> _parent;

		public HierarchyNode(T node, IEnumerable<HierarchyNode<T>> childNodes, int depth, long left, long right)
		{
			// Equals(node, null) is used instead of == so the check compiles for an unconstrained
			// T; a value-type payload never fails it.
			if (Equals(node, null))
			{
				throw new ArgumentNullException(nameof(node), $"{nameof(node)} cannot be null");
			}

			if (depth < 0)
			{
				throw new ArgumentException("depth cannot be less than zero", nameof(depth));
			}

			_node = node;
			// A null child sequence becomes an empty list, so ChildNodes is never null.
			this._childNodes = (childNodes ?? Enumerable.Empty<HierarchyNode<T>>()).ToList();
			_depth = depth;
			// Because the child list is fixed here, the flattened list built on first use stays
			// valid for the life of the node.
			_flattened = new Lazy<IReadOnlyList<HierarchyNode<T>>>(() => FlattenHierarchy().ToList());
			_left = left;
			_right = right;

			// A child passed to two parents keeps the parent that was constructed later.
			foreach (HierarchyNode<T> childNode in this._childNodes)
			{
				childNode._parent = this;
			}
		}

		public T Node => _node;

		public HierarchyNode<T> Parent => _parent;

		public IReadOnlyList<HierarchyNode<T>> ChildNodes => _childNodes;

		public int Depth => _depth;

		/// <summary>
		/// A node counts as a root until some later node's constructor adopts it as a child.
		/// </summary>
		public bool IsRoot => _parent == null;

		public bool HasChildren => ChildNodes != null && ChildNodes.Any();

		public long Left => _left;

		public long Right => _right;

		/// <summary>
		/// A null node converts to default(T) instead of throwing.
		/// </summary>
		public static implicit operator T(HierarchyNode<T> item) => item == null ? default(T) : item.Node;

		/// <summary>
		/// Enumeration starts with this node itself, so a leaf yields exactly one item.
		/// </summary>
		public IEnumerator<HierarchyNode<T>> GetEnumerator() => GetFlatChildren().GetEnumerator();

		/// <summary>
		/// Returns the same cached flattened sequence as the enumerators, typed non-generically.
		/// </summary>
		public IEnumerator GetEnumerator1() => GetFlatChildren().GetEnumerator();

		IEnumerator IEnumerable.GetEnumerator() => GetFlatChildren().GetEnumerator();

		public IReadOnlyList<HierarchyNode<T>> GetFlatChildren() => _flattened.Value;

		/// <summary>
		/// Walks upward and yields this node first and the root last; for a grandchild the order is
		/// grandchild, child, root.
		/// </summary>
		public IEnumerable<HierarchyNode<T>> GetParents()
		{
			var parent = this;
			while (parent != null)
			{
				yield return parent;
				parent = parent.Parent;
			}
		}

		/// <summary>
		/// Reverse buffers the whole chain, then yields the root first and this node last.
		/// </summary>
		public IEnumerable<HierarchyNode<T>> GetParentsDescending()
		{
			return GetParents().Reverse();
		}

		/// <summary>
		/// Pre-order recursion that yields a node, then each child's subtree in child order. For
		/// root A with children B (which has child D) and C, the order is A, B, D, C.
		/// </summary>
		private IEnumerable<HierarchyNode<T>> FlattenHierarchy()
		{
			yield return this;
			if (!HasChildren)
			{
				yield break;
			}

			foreach (var child in ChildNodes)
			{
				foreach (var childOfChild in child.FlattenHierarchy())
				{
					yield return childOfChild;
				}
			}
		}

		/// <summary>
		/// Hashes the payload only, matching Equals, so nodes with equal payloads hash alike
		/// wherever they sit in a tree.
		/// </summary>
		public override int GetHashCode()
		{
			return Node.GetHashCode();
		}

		public override bool Equals(object obj)
		{
			var result = false;
			if (obj != null)
			{
				var asNode = obj as HierarchyNode<T>;
				if (asNode != null) result = Equals(asNode);
				// This check runs after the node test, so when obj is both a node and a T (as when
				// T is object), the payload comparison decides the result.
				if (obj is T) result = Equals((T)obj);
			}
			return result;
		}

		/// <summary>
		/// Two nodes are equal when their payloads are equal, whatever their depth, bounds or
		/// parents.
		/// </summary>
		public bool Equals(HierarchyNode<T> other) => !Equals(other, null) && Equals(other.Node);

		public bool Equals(T other) => Node.Equals(other);

		public override string ToString() => Node.ToString();

		/// <summary>
		/// Any node sorts after null, and two nodes with the same Left compare as equal.
		/// </summary>
		public int CompareTo(HierarchyNode<T> other)
		{
			return other == null ? 1 : Left.CompareTo(other.Left);
		}
	}
}
