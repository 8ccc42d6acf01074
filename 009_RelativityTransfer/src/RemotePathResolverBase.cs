namespace Relativity.Transfer
{
	/// <summary>
	/// The base of the clients' resolvers that map a remote (UNC) path onto the client's storage path.
	/// </summary>
	public abstract class RemotePathResolverBase : IRemotePathResolver
	{
		protected RemotePathResolverBase()
			: this(ServiceObjectLocator.GetService<IFileSystemService>())
		{
		}

		protected RemotePathResolverBase(IFileSystemService fileSystemService)
		{
			this.FileSystemService = fileSystemService;
		}

		protected IFileSystemService FileSystemService { get; }

		public string ResolvePath(string path)
		{
			return this.OnResolvePath(path);
		}

		protected abstract string OnResolvePath(string path);
	}
}
