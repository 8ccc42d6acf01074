/*
 * Reports the state of automatic batching; every member is nullable, and the status codes are
 * negative integers from -1 to -3.
 */
using System;

namespace Relativity.Services.Batching
{
	public class AutoBatchProgress
	{
		public int? DocumentsToBeBatched { get; set; }
		public DateTime? LastSuccessfulRun { get; set; }
		public string LastReportedError { get; set; }
		public ProgressStatus? Status { get; set; }
		public enum ProgressStatus
		{
			Pending = -1,
			Processing = -2,
			Error = -3
		}
	}
}
