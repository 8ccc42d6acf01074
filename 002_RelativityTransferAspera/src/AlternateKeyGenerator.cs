using Relativity.Transfer;
namespace Relativity.Transfer.Aspera
{
	using System;

	/// <summary>
	/// Internal class which creates the path keys used by the Aspera transfer engine.
	/// </summary>
	internal class AlternateKeyGenerator : ITransferPathKeyGenerator
	{
		/// <summary>
		/// The <see cref="IFileSystemService"/>.
		/// </summary>
		private readonly IFileSystemService fileSystemService;

		/// <summary>
		/// Initializes a new instance of the <see cref="AlternateKeyGenerator" /> class.
		/// </summary>
		/// <param name="service">
		/// The <see cref="IFileSystemService"/>.
		/// </param>
		public AlternateKeyGenerator(IFileSystemService service)
		{
			this.fileSystemService = service;
		}

		/// <summary>
		/// Creates a full path key used to uniquely identify items within the transfer engine.
		/// </summary>
		/// <param name="path">The full path.</param>
		/// <returns>Returns the path key.</returns>
		public long GetKey(string path)
		{
			// Both overloads delegate to PrimaryKeyGenerator, so a string path and a TransferPath
			// resolving to the same combined target string yield the same key.
			return PrimaryKeyGenerator.CreateKey(path);
		}

		/// <summary>
		/// Creates a full target path key used to uniquely identify items within the transfer engine.
		/// </summary>
		/// <param name="path">The <see cref="TransferPath"/> instance.</param>
		/// <returns>Returns the path key, or zero when no file name can be determined.</returns>
		public long GetKey(TransferPath path)
		{
			// shouldn't be null based on business logic that guarantees path is validated
			if (path == null)
			{
				throw new ArgumentNullException("path");
			}

			// if a fully qualified path has been given to the target file name
			// the transfer engine will use that as the target path
			string targetFile = path.TargetFileName;
			// An empty target file name counts as absent, so the key falls back to the source file
			// name rather than keying on the bare target directory.
			if (string.IsNullOrEmpty(targetFile))
			{
				// fallback on the source path filename if no target path was specified
				targetFile = this.fileSystemService.GetFileName(path.SourcePath);
			}

			if (!string.IsNullOrEmpty(targetFile))
			{
				// With no target path the key is built from the file name alone, so two items with
				// the same name and no target path get the same key.
				string fullTargetPath = string.IsNullOrEmpty(path.TargetPath) ?
					targetFile :
					this.fileSystemService.Combine(path.TargetPath, targetFile);
				return this.GetKey(fullTargetPath);
			}
			else
			{
				// Zero is returned when neither the target nor the source yields a file name;
				// callers cannot tell this apart from a real key of zero.
				return 0;
			}
		}
	}
}
