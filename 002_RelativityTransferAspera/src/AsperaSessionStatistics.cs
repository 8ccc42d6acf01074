/*
 * Holds the counters of one Aspera session, refreshed from each SDK SessionStats snapshot. Most
 * totals are overwritten with the SDK's running values rather than summed. The file listener adds
 * them onto the job statistics and reads the failure counts to decide the job status.
 */
namespace Relativity.Transfer.Aspera
{
	using global::Aspera.Transfer;

	internal class AsperaSessionStatistics
	{
		public bool PreCalcJobEnabled { get; set; }

		public bool PreCalcCompleted { get; set; }

		public bool SessionError { get; set; }

		public string SessionErrorMesage { get; set; }

		public long TotalRequestFiles { get; set; }

		public long TotalRequestBytes { get; set; }

		public long TotalTransferredFiles { get; set; }

		public double TotalTransferTimeSeconds { get; set; }

		public long TotalTransferredBytes { get; set; }

		public long TotalFailedFiles { get; set; }

		public long TotalFatalErrors { get; set; }

		/// <summary>
		/// Resets for a new session. PreCalcCompleted starts true, so publishing statistics is not
		/// held back unless something later sets it false.
		/// </summary>
		public void Clear()
		{
			this.PreCalcJobEnabled = false;
			this.PreCalcCompleted = true;
			this.SessionError = false;
			this.SessionErrorMesage = null;
			this.TotalTransferredBytes = 0;
			this.TotalFailedFiles = 0;
			this.TotalFatalErrors = 0;
			this.TotalRequestBytes = 0;
			this.TotalRequestFiles = 0;
			this.TotalTransferTimeSeconds = 0;
			this.TotalTransferredFiles = 0;
		}

		/// <summary>
		/// An error state or error event marks the session as failed even when stats is null; the
		/// counters change only when stats is present.
		/// </summary>
		public void Update(TransferEvent evnt, SessionStats stats)
		{
			if (stats?.State == SessionState.Error || evnt == TransferEvent.Error)
			{
				this.SessionError = true;
			}

			if (stats == null)
			{
				return;
			}

			if (this.PreCalcJobEnabled)
			{
				this.TotalRequestFiles = System.Convert.ToInt64(stats.PreCalcTotalFiles);
			}

			this.TotalRequestBytes = (long)stats.PreCalcTotalBytes;
			this.TotalTransferredBytes = (long)stats.TotalWrittenBytes;
			this.TotalTransferredFiles = (long)stats.FilesComplete;
			this.TotalFailedFiles = (long)stats.FilesFailed;
			// ElapsedUSec is in microseconds, so 2,500,000 becomes 2.5 seconds.
			this.TotalTransferTimeSeconds = stats.ElapsedUSec / 1000000.0;

			if (!this.PreCalcCompleted && this.TotalRequestFiles > 0)
			{
				this.PreCalcCompleted = true;
			}

			// Only the first error message of the session is kept.
			if (AsperaErrorHelper.IsValidErrorCode(stats.ErrorCode) && string.IsNullOrEmpty(this.SessionErrorMesage))
			{
				this.SessionErrorMesage = AsperaErrorHelper.GetDisplayErrorMessage(stats);
			}

			if (AsperaErrorHelper.IsLicenseError(stats.ErrorCode) && this.TotalFatalErrors == 0)
			{
				this.TotalFatalErrors++;
			}
		}
	}
}
