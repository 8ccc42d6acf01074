namespace Relativity.Transfer.FileShare.Paths
{
	using System;

	/// <summary>
	/// Represents an abstract object to resolve <see cref="TransferPathStatus"/> from an <see cref="Exception"/>.
	/// </summary>
	internal interface IFilesharePathStatusResolver
	{
		/// <summary>
		/// Resolves the path status for the specified exception.
		/// </summary>
		/// <param name="exception">
		/// The exception.
		/// </param>
		/// <returns>
		/// The <see cref="TransferPathStatus"/> value.
		/// </returns>
		TransferPathStatus Resolve(Exception exception);
	}
}
