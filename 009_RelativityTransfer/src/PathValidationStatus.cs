namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a validation status of a given path.
	/// </summary>
	public enum PathValidationStatus
	{
		/// <summary>
		/// The transfer path is ok.
		/// </summary>
		Ok = 0,

		/// <summary>
		/// The source path is too long.
		/// </summary>
		SourcePathTooLong = 1,

		/// <summary>
		/// The target path is too long.
		/// </summary>
		TargetPathToLong = 2,

		/// <summary>
		/// The file type is wrong.
		/// </summary>
		WrongFileType = 3,
	}
}
