namespace Relativity.Transfer
{
	/// <summary>
	/// Defines the mechanism for key generation operations allowing retrieval and persistence of file-system paths.
	/// </summary>
	public interface ITransferPathKeyGenerator
	{
		/// <summary>
		/// Gets key value for given path.
		/// </summary>
		/// <param name="path">
		/// The path to be converted to key value.
		/// </param>
		/// <returns>
		/// The key value.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">
		/// Raised when <paramref name="path"/> is null or empty.
		/// </exception>
		long GetKey(string path);

		/// <summary>
		/// Gets key value for given path.
		/// </summary>
		/// <param name="path">
		/// The path to be converted to key value.
		/// </param>
		/// <returns>
		/// The key value.
		/// </returns>
		long GetKey(TransferPath path);
	}
}
