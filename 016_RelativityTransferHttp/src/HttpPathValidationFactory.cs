/*
 * Builds path validation for the HTTP client: each call returns a new provider holding a single
 * path-length validator bounded by HttpClientLimits.
 */
using Relativity.Transfer.Http.Resources;

namespace Relativity.Transfer.Http
{
	internal class HttpPathValidationFactory : IPathValidationFactory
	{
		public ITransferLog Log { get; set; }

		public HttpPathValidationFactory(ITransferLog log)
		{
			this.Log = log;
		}

		public IPathValidationProvider CreatePathValidationProvider()
		{
			var provider = new PathValidationProvider();
			var clientLimits = new HttpClientLimits();
			// The file system service comes from the global service locator, not from a
			// constructor argument.
			IFileSystemService fileSystemService = ServiceObjectLocator.GetService<IFileSystemService>();
			var pathLengthValidator = new PathLengthValidator(clientLimits, fileSystemService, this.Log);
			provider.Register(pathLengthValidator);
			return provider;
		}
	}
}
