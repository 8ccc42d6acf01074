namespace Relativity.Transfer.Aspera
{
	using System;
	using System.Collections.Generic;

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

			foreach (string suffix in new[] { this.configuration.ResumeSuffix, this.configuration.PartialFileSuffix })
			{
				if (!string.IsNullOrEmpty(suffix) && !string.IsNullOrEmpty(transferPath.SourcePath)
					&& transferPath.SourcePath.EndsWith(suffix, StringComparison.OrdinalIgnoreCase))
				{
					return PathValidationResult.Error(
						transferPath,
						PathValidationStatus.WrongFileType,
						$"The '{transferPath.SourcePath}' file cannot be transferred by Aspera: files ending with '{suffix}' are the engine's unfinished transfers.");
				}
			}

			return PathValidationResult.Ok(transferPath);
		}

		/// <inheritdoc />
		public void Validate(IEnumerable<string> searchPaths, string targetPath)
		{
			// Search paths and the target are folders; only files have a type to check.
		}
	}
}
