namespace Relativity.Transfer
{
	/// <summary>
	/// A file found by the <see cref="IFileSystemService"/>.
	/// </summary>
	public sealed class FileItem
	{
		public FileItem(string fullName, string name, string folderName, long length)
		{
			this.FullName = fullName;
			this.Name = name;
			this.FolderName = folderName;
			this.Length = length;
		}

		public string FolderName { get; }

		public string FullName { get; }

		public long Length { get; }

		public string Name { get; }
	}
}
