namespace Relativity.Services.HierarchyExtensions
{
	using System.Collections.Generic;

	/// <summary>
	/// Interface that describes an element in a hierarchical collection.
	/// </summary>
	/// <typeparam name="TProperty">Type of ParentId and ItemId.</typeparam>
	public interface IHierarchical<TProperty>
	{
		/// <summary>
		/// Gets the parent.
		/// </summary>
		/// <value>
		/// The parent.
		/// </value>
		TProperty ParentId { get; }

		/// <summary>
		/// Gets the item that corresponds to this element.
		/// Used to search for the parent or children.
		/// </summary>
		/// <value>
		/// The item.
		/// </value>
		TProperty ItemId { get; }
	}

	/// <summary>
	/// Interface that describes the mandatory search methods of a hierarchical collection helper.
	/// </summary>
	/// <typeparam name="T">The collection model type.</typeparam>
	public interface IHierarchySearcher<T>
	{
		/// <summary>
		/// Gets all the roots of the hierarchy.
		/// </summary>
		/// <returns>The roots of the hierarchy.</returns>
		IEnumerable<T> GetAllRoots();

		/// <summary>
		/// Gets the children of a collection element.
		/// </summary>
		/// <param name="parent">The parent element.</param>
		/// <returns>The children of the element.</returns>
		IEnumerable<T> GetChildren(T parent);

		/// <summary>
		/// Gets the parent of a hierarchy element.
		/// </summary>
		/// <param name="item">The element to search the parent of.</param>
		/// <returns>The parent of the element.</returns>
		T GetItemsParent(T item);
	}

	/// <summary>
	/// Interface that describes the requirements of an element that uses nested sets to assemble
	/// its hierarchical collection.
	/// </summary>
	public interface INestedSet
	{
		/// <summary>
		/// Gets the left parameter of the element.
		/// </summary>
		long Left { get; }

		/// <summary>
		/// Gets the right parameter of the element.
		/// </summary>
		long Right { get; }
	}
}
