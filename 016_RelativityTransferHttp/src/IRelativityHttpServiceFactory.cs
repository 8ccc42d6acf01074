namespace Relativity.Transfer.Http
{
	/// <summary>
	/// The Relativity http service factory interface.
	/// </summary>
	internal interface IRelativityHttpServiceFactory : IRelativityServiceFactory
	{
		/// <summary>
		/// Creates a new FileIOService.
		/// </summary>
		/// <param name="workspace">
		/// The workspace Id.
		/// </param>
		/// <returns>
		/// The <see cref="IFileIoService"/>.
		/// </returns>
		IFileIoService CreateFileIoService(Workspace workspace);
	}
}
