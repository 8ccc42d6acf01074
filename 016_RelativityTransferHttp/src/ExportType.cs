namespace Relativity.Transfer.Http
{
	/// <summary>
	/// Description of export type.
	/// </summary>
	public enum ExportType
	{
		/// <summary>
		/// The full text.
		/// </summary>
		FullText = 0,

		/// <summary>
		/// The long text field artifact.
		/// </summary>
		LongTextFieldArtifact = 1,

		/// <summary>
		/// The file field file token.
		/// </summary>
		FileFieldArtifact = 2,

		/// <summary>
		/// The native file.
		/// </summary>
		NativeFile = 3,

		/// <summary>
		/// The unknown.
		/// </summary>
		Unknown = 4,
	}
}
