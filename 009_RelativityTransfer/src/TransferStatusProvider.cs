namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a status provider that gets the status of transfer based on statistical data.
	/// </summary>
	internal sealed class TransferStatusProvider
	{
		/// <summary>
		/// The configuration used for the transfer.
		/// </summary>
		private readonly ClientConfiguration configuration;

		/// <summary>
		/// Initializes a new instance of the <see cref="TransferStatusProvider"/> class.
		/// </summary>
		/// <param name="configuration">The configuration used for the transfer.</param>
		public TransferStatusProvider(ClientConfiguration configuration)
		{
			// configuration is not checked for null; a null value fails only later, when a status
			// is requested.
			this.configuration = configuration;
		}

		/// <summary>
		/// Gets a value indicating whether to <see cref="IClientConfigurationReadOnly.FileNotFoundErrorsDisabled"/> errors as warnings.
		/// </summary>
		private bool TreatMissingFilesAsWarnings => this.configuration.FileNotFoundErrorsDisabled;

		/// <summary>
		/// Gets the status of the transfer.
		/// </summary>
		/// <param name="statistics">The statistics to examine.</param>
		/// <returns>The status of the transfer as determined by clients configuration and transfer statistics.</returns>
		public TransferStatus GetTransferStatus(ITransferStatistics statistics)
		{
			// The order of these checks decides precedence. For example, a run with missing files
			// that are treated as warnings, plus one fatal error, returns Fatal. If the
			// missing-files check ran after HasTransferFailed, a run with zero transferred files
			// could be reported as Failed instead.
			if (this.IsTransferFatallyFailed(statistics))
			{
				return TransferStatus.Fatal;
			}

			if (this.IsTransferSuccessfulWithWarningForNotFoundFiles(statistics))
			{
				// Missing files treated as warnings still map to Successful, not
				// CompletedWithWarnings. JobError is not examined on this path.
				return TransferStatus.Successful;
			}

			if (this.IsTransferSuccessfulForFilesIdentifiedAsMalware(statistics))
			{
				// Malware with no failed files is reported as completed with warnings, even when
				// files are missing and missing files are treated as errors.
				return TransferStatus.CompletedWithWarnings;
			}

			if (this.HasTransferFailed(statistics))
			{
				return TransferStatus.Failed;
			}

			return TransferStatus.Successful;
		}

		/// <summary>
		/// Indicates that a transfer has failed fatally and cannot be resumed in the future.
		/// </summary>
		/// <param name="statistics">The statistics to analyze.</param>
		/// <returns><see langword="true" /> if the transfer has failed; otherwise <see langword="false" />.</returns>
		private bool IsTransferFatallyFailed(ITransferStatistics statistics)
		{
			// When retry is disabled, any permission or bad-path error is fatal. When it is
			// enabled, the same counts fall through to HasTransferFailed as ordinary failures.
			return statistics.TotalFatalErrors > 0 ||
			       (!this.configuration.PermissionErrorsRetry && statistics.TotalFilePermissionsErrors > 0) ||
			       (!this.configuration.BadPathErrorsRetry && statistics.TotalBadPathErrors > 0);
		}
	
		/// <summary>
		/// Indicates that a transfer has failed.
		/// </summary>
		/// <param name="statistics">The statistics to analyze.</param>
		/// <returns><see langword="true"/> if a failed transfer; otherwise <see langword="false"/>.</returns>
		private bool HasTransferFailed(ITransferStatistics statistics)
		{
			return statistics.JobError ||
			       (!this.TreatMissingFilesAsWarnings && statistics.TotalFilesNotFound > 0) ||
			       statistics.TotalFailedFiles > 0 ||
			       (!this.configuration.TransferEmptyDirectories && statistics.TotalTransferredFiles == 0) ||
			       (this.configuration.PermissionErrorsRetry && statistics.TotalFilePermissionsErrors > 0) ||
			       (this.configuration.BadPathErrorsRetry && statistics.TotalBadPathErrors > 0);
		}

		/// <summary>
		/// Indicates if transfer successful, but contains not found files and they are qualified as warnings.
		/// </summary>
		/// <param name="statistics">The statistics to analyze.</param>
		/// <returns>
		/// <see langword="true"/> if transfer is successful; otherwise <see langword="false"/>.
		/// </returns>
		private bool IsTransferSuccessfulWithWarningForNotFoundFiles(ITransferStatistics statistics)
		{
			return statistics.TotalFilesNotFound > 0 &&
			       this.TreatMissingFilesAsWarnings &&
			       statistics.TotalFailedFiles == 0 &&
			       statistics.TotalFilePermissionsErrors == 0 &&
			       statistics.TotalBadPathErrors == 0 &&
			       statistics.TotalFilesIdentifiedAsMalware == 0;
		}

		/// <summary>
		/// Indicates if transfer completed, but contains files identified as malware.
		/// </summary>
		/// <param name="statistics">The statistics to analyze.</param>
		/// <returns>
		/// <see langword="true"/> if transfer is completed with warnings; otherwise <see langword="false"/>.
		/// </returns>
		private bool IsTransferSuccessfulForFilesIdentifiedAsMalware(ITransferStatistics statistics)
		{
			return statistics.TotalFilesIdentifiedAsMalware > 0 && statistics.TotalFailedFiles == 0;
		}
	}
}
