namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using System.IO;
	using System.Linq;
	using Relativity.Transfer.Resources;

	/// <summary>
	/// Validates that a source file is not one of the Aspera engine's own working files: a file whose name
	/// ends with the configured resume suffix or partial file suffix is taken by the engine for an
	/// unfinished transfer, so it cannot be transferred.
	/// </summary>
	internal class FileTypeValidator : IPathValidator
	{
		private readonly AsperaClientConfiguration configuration;

		/// <summary>
		/// Initializes a new instance of the <see cref="FileTypeValidator"/> class.
		/// </summary>
		/// <param name="configuration">The Aspera configuration holding the suffixes.</param>
		public FileTypeValidator(AsperaClientConfiguration configuration)
		{
			this.configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
		}

		/// <inheritdoc />
		public PathValidationResult Validate(TransferPath transferPath)
		{
			if (transferPath == null)
			{
				throw new ArgumentNullException(nameof(transferPath));
			}

			string suffix = this.GetRefusedSuffix(transferPath.SourcePath);
			if (suffix != null)
			{
				return PathValidationResult.Error(
					transferPath,
					PathValidationStatus.WrongFileType,
					$"The '{transferPath.SourcePath}' file cannot be transferred by Aspera: files ending with '{suffix}' are the engine's unfinished transfers.");
			}

			return PathValidationResult.Ok(transferPath);
		}

		/// <inheritdoc />
		public void Validate(IEnumerable<string> searchPaths, string targetPath)
		{
			// A searched folder holding the engine's unfinished transfers (at any level) is refused whole.
			foreach (string folder in searchPaths.Where(Directory.Exists))
			{
				string[] suffixes = Directory.EnumerateFiles(folder, "*", SearchOption.AllDirectories).Select(this.GetRefusedSuffix).Where(x => x != null).ToArray();
				if (suffixes.Length > 0)
				{
					throw new TransferException(
						string.Format(CultureInfo.CurrentCulture, CoreStrings.UnsupportedFileExtensionError, string.Join("', '", suffixes.Distinct())) + " "
						+ string.Format(CultureInfo.CurrentCulture, CoreStrings.UnsupportedFileExtensionMessage, suffixes.Length, folder),
						true);
				}
			}
		}

		private string GetRefusedSuffix(string path)
		{
			return new[] { this.configuration.ResumeSuffix, this.configuration.PartialFileSuffix }
				.FirstOrDefault(x => !string.IsNullOrEmpty(x) && !string.IsNullOrEmpty(path) && path.EndsWith(x, StringComparison.OrdinalIgnoreCase));
		}
	}
}
