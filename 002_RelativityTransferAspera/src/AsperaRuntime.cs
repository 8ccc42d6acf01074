namespace Relativity.Transfer.Aspera
{
	using System;
	using System.IO;

	/// <summary>
	/// Prepares the Aspera runtime a transfer or a diagnostic check runs on: its folders and its
	/// aspera.conf, built from the client configuration.
	/// </summary>
	internal class AsperaRuntime
	{
		private readonly ITransferLog log;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaRuntime"/> class.
		/// </summary>
		/// <param name="log">The transfer log.</param>
		public AsperaRuntime(ITransferLog log)
		{
			this.log = log ?? throw new ArgumentNullException(nameof(log));
		}

		/// <summary>
		/// Gets the paths of the installed runtime, or <c>null</c> before <see cref="Install"/>.
		/// </summary>
		public AsperaRuntimePaths Paths { get; private set; }

		/// <summary>
		/// Installs the runtime for the configuration: each engine version (and ascp4) gets its own
		/// folder under the local application data folder, and its aspera.conf is written from the
		/// configuration's thread counts and resume suffix.
		/// </summary>
		/// <param name="configuration">The Aspera configuration.</param>
		public void Install(AsperaClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			string engine = configuration.UseAscp4 ? "ascp4" : "ascp";
			string root = Path.Combine(
				Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
				"Relativity",
				"Aspera",
				configuration.AscpClientVersion + (configuration.UseAscp4 ? "-ascp4" : string.Empty));
			AsperaRuntimePaths paths = new AsperaRuntimePaths(root, Path.DirectorySeparatorChar == '\\' ? engine + ".exe" : engine);
			new AsperaConfBuilder(paths).Build(configuration);
			this.Paths = paths;
			this.log.LogInformation("Installed the Aspera runtime in the '{RuntimeDirectory}' folder.", root);
		}
	}
}
