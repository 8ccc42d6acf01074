namespace Relativity.Transfer.Enumeration.Filters
{
	/// <summary>
	///     Defines a generic set of filter rules used for implementation specific path enumeration results.
	/// </summary>
	public interface IFilter<in T>
	{
		/// <summary>
		/// Used to display denial reasons.
		/// </summary>
		string Message { get; }

		/// <summary>
		/// Checks whether the specific filter criteria are met.
		/// </summary>
		/// <param name="item">
		/// The item to be examined.
		/// </param>
		/// <returns>
		/// Value <c>true</c> means the criteria are met.
		/// </returns>
		bool IsMet(T item);
	}
}
