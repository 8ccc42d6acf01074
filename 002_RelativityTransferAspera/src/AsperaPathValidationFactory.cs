namespace Relativity.Transfer.Aspera
{
	/// <summary>
	/// Defines the factory for creating the Aspera path validation.
	/// </summary>
	/// <seealso cref="Relativity.Transfer.IPathValidationFactory" />
	internal class AsperaPathValidationFactory : IPathValidationFactory
	{
		private ITransferLog log;

		/// <summary>
		/// Gets or sets the configuration.
		/// </summary>
		public AsperaClientConfiguration Configuration { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaPathValidationFactory"/> class.
		/// </summary>
		/// <param name="log">Defines the log.</param>
		/// <param name="configuration">Defines the configuration.</param>
		public AsperaPathValidationFactory(ITransferLog log, ClientConfiguration configuration)
		{
			this.log = log;
			// Any other ClientConfiguration is wrapped in a new AsperaClientConfiguration, so
			// Configuration is never null unless that constructor allows a null argument.
			this.Configuration = configuration as AsperaClientConfiguration ?? new AsperaClientConfiguration(configuration);
		}

		/// <inheritdoc />
		public IPathValidationProvider CreatePathValidationProvider()
		{
			// The file system service is resolved from the service locator on every call rather
			// than injected.
			var fileService = ServiceObjectLocator.GetService<IFileSystemService>();
			var limits = new AsperaClientLimits();

			IPathValidationProvider provider = new PathValidationProvider();
			IPathValidator fileTypeValidator = new FileTypeValidator(this.Configuration);
			IPathValidator pathLengthValidator = new PathLengthValidator(limits, fileService, this.log);

			// Validators are registered length first, then file type; if the provider runs them in
			// registration order, path length is checked before type.
			provider.Register(pathLengthValidator);
			provider.Register(fileTypeValidator);

			return provider;
		}
	}
}
