namespace Relativity.Transfer
{
	/// <summary>
	/// A folder found by the <see cref="IFileSystemService"/>; <see cref="Parent"/> is null for a root.
	/// </summary>
	public sealed class FolderItem
	{
		public FolderItem(string fullName, string name, string parent)
		{
			this.FullName = fullName;
			this.Name = name;
			this.Parent = parent;
		}

		public string FullName { get; }

		public string Name { get; }

		public string Parent { get; }
	}
}
