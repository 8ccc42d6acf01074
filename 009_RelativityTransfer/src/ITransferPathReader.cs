namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Defines the mechanism for streaming <see cref="TransferPath"/> data from the underlying persistence layer.
	/// </summary>
	public interface ITransferPathReader : IDisposable
	{
		/// <summary>
		/// Gets the current transfer path record.
		/// </summary>
		/// <returns>
		/// Current transfer path record.
		/// </returns>
		/// <exception cref="System.InvalidOperationException">
		/// Raised when the instance object state does not allow the invocation of the method.
		/// </exception>
		TransferPathRecord GetRecord();

		/// <summary>
		/// Advances the underlying cursor next record.
		/// </summary>
		/// <returns>
		/// Value <c>true</c> means next record found.
		/// Value <c>false</c> means there is no more records.
		/// </returns>
		bool Read();
	}
}
