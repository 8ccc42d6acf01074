namespace Relativity.Transfer.Paths
{
	using System;

	/// <summary>
	/// Default <see cref="IPathStatusChecker" /> implementation.
	/// </summary>
	internal class RetryablePathStatusChecker : IPathStatusChecker
	{
		/// <summary>
		/// Any transfer configuration (e.g. maxErrorRetries).
		/// </summary>
		private readonly ClientConfiguration configuration;

		/// <summary>
		/// Initializes a new instance of the <see cref="RetryablePathStatusChecker" /> class.
		/// </summary>
		/// <param name="configuration">The transfer configuration.</param>
		public RetryablePathStatusChecker(ClientConfiguration configuration)
		{
			if (configuration == null)
			{
				throw new ArgumentNullException(nameof(configuration));
			}

			this.configuration = configuration;
		}

		/// <summary>
		/// Determines whether the specified status result status is retry-/completeable.
		/// </summary>
		/// <param name="status">The status result.</param>
		/// <returns>
		///   <c>true</c> if the specified status result is final; otherwise, <c>false</c>.
		/// </returns>
		public bool IsCompleted(TransferPathStatus status)
		{
			if (status == TransferPathStatus.Successful || status == TransferPathStatus.Skipped)
			{
				return true;
			}

			// The three error statuses count as completed only when their retry flag is off. This
			// mirrors IsRetrayable, so each of those errors is always exactly one of completed or
			// retryable.
			if (status == TransferPathStatus.BadPathError && !this.configuration.BadPathErrorsRetry)
			{
				return true;
			}

			if (status == TransferPathStatus.FileNotFound && !this.configuration.FileNotFoundErrorsRetry)
			{
				return true;
			}

			if (status == TransferPathStatus.PermissionsError && !this.configuration.PermissionErrorsRetry)
			{
				return true;
			}

			return false;
		}

		public bool IsRetrayable(TransferPathStatus status)
		{
			// Started and Transferring count as retryable, so a path left mid-transfer is
			// attempted again.
			if (status == TransferPathStatus.Failed || status == TransferPathStatus.Started || status == TransferPathStatus.Transferring)
			{
				return true;
			}

			if (status == TransferPathStatus.BadPathError && this.configuration.BadPathErrorsRetry)
			{
				return true;
			}

			if (status == TransferPathStatus.FileNotFound && this.configuration.FileNotFoundErrorsRetry)
			{
				return true;
			}

			if (status == TransferPathStatus.PermissionsError && this.configuration.PermissionErrorsRetry)
			{
				return true;
			}

			// Statuses not named here are neither completed nor retryable by this checker.
			return false;
		}
	}
}
