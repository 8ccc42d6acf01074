namespace Relativity.Transfer
{
	/// <summary>
	/// Encapsulates options used in path enumeration to define specific behavior.
	/// </summary>
	public enum PathEnumeratorOption
	{
		/// <summary>
		/// No option is used.
		/// </summary>
		None = 0,

		/// <summary>
		/// Only top-level directory contents and files are enumerated.
		/// </summary>
		TopDirectoryOnly = 1 << 0,

		/// <summary>
		/// All directories level are enumerated.
		/// </summary>
		AllDirectories = 1 << 1,
	}
}
