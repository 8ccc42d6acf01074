namespace Relativity.Services.DataContracts.DTOs.Folder
{
	/// <summary>
	/// Two independent flags; CanView is reported separately from whether the index exists.
	/// </summary>
	public class FolderStatus
	{
		/// <summary>
		/// This flag will be used to indicate that index exists on the passed in folder.
		/// </summary>
		public bool Exists { get; set; }

		/// <summary>
		/// This flag will be used to indicate the current user have permissions to view the index.
		/// </summary>
		public bool CanView { get; set; }
	}
}
