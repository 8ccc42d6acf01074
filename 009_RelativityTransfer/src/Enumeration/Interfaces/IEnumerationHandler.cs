namespace Relativity.Transfer.Enumeration.Interfaces
{
	/// <summary>
	/// Receives what an enumeration reports: statistics, issues or serialized batches.
	/// </summary>
	/// <typeparam name="T">The type of the reported value.</typeparam>
	public interface IEnumerationHandler<in T>
	{
		/// <summary>
		/// Reports a value.
		/// </summary>
		/// <param name="value">The reported value.</param>
		void Report(T value);
	}
}
