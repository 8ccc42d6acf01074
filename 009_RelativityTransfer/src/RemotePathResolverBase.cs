namespace Relativity.Transfer
{
	/// <summary>
	/// The base of the clients' resolvers that map a remote (UNC) path onto the client's storage path.
	/// </summary>
	public abstract class RemotePathResolverBase : IRemotePathResolver
	{
		/// <summary>
		/// The process's file-system service; the resolvers reach it through the type (it is static).
		/// </summary>
		protected static IFileSystemService FileSystemService => ServiceObjectLocator.GetService<IFileSystemService>();

		public string ResolvePath(string path)
		{
			return this.OnResolvePath(path);
		}

		protected abstract string OnResolvePath(string path);
	}
}
