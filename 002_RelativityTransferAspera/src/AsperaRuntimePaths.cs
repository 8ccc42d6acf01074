namespace Relativity.Transfer.Aspera
{
	using System;
	using System.IO;

	/// <summary>
	/// Defines the folders and files of an installed Aspera runtime: the engine in <c>bin</c>, its
	/// configuration (aspera.conf) in <c>etc</c>.
	/// </summary>
	internal class AsperaRuntimePaths
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="AsperaRuntimePaths"/> class.
		/// </summary>
		/// <param name="rootDirectory">The runtime's root folder.</param>
		/// <param name="engineFileName">The file name of the engine program in the bin folder.</param>
		public AsperaRuntimePaths(string rootDirectory, string engineFileName)
		{
			if (string.IsNullOrEmpty(rootDirectory))
			{
				throw new ArgumentNullException(nameof(rootDirectory));
			}

			this.BinDirectory = Path.Combine(rootDirectory, "bin");
			this.EtcDirectory = Path.Combine(rootDirectory, "etc");
			this.AsperaEngineFile = Path.Combine(this.BinDirectory, engineFileName);
		}

		/// <summary>
		/// Gets the folder holding the engine.
		/// </summary>
		public string BinDirectory { get; }

		/// <summary>
		/// Gets the folder holding the engine's configuration.
		/// </summary>
		public string EtcDirectory { get; }

		/// <summary>
		/// Gets the full path of the engine program (ascp).
		/// </summary>
		public string AsperaEngineFile { get; }

		/// <summary>
		/// Gets or sets the full path of the aspera.conf file.
		/// </summary>
		public string AsperaConfigFile { get; set; }

		/// <summary>
		/// Creates the runtime's folders when they don't exist.
		/// </summary>
		public void Create()
		{
			Directory.CreateDirectory(this.BinDirectory);
			Directory.CreateDirectory(this.EtcDirectory);
		}
	}
}
