namespace Relativity.DataTransfer.Nodes
{
	using System.IO;

	/// <summary>
	/// The directory separators nodes and target paths are built with.
	/// </summary>
	public static class PathConstants
	{
		/// <summary>
		/// The separator of this machine's paths, joining a node's name to its parent's path.
		/// </summary>
		public static readonly string DirectorySeparatorAsString = Path.DirectorySeparatorChar.ToString();

		/// <summary>
		/// The separator of Unix paths.
		/// </summary>
		public const string UnixDirectorySeparator = "/";

		/// <summary>
		/// The separator of Windows paths.
		/// </summary>
		public const char WindowsSingleCharDirectorySeparator = '\\';
	}
}
