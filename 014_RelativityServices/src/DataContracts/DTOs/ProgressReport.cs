/*
 * Holds a progress snapshot made of a message and optional completed and total step counts, either
 * of which may be null. All three values are set in the constructor, and the private setters keep
 * outside code from changing them afterwards.
 */
namespace Relativity.Services.DataContracts.DTOs
{
	public class ProgressReport
	{
		public ProgressReport(string message, int? completedSteps, int? totalSteps)
		{
			this.Message = message;
			this.CompletedSteps = completedSteps;
			this.TotalSteps = totalSteps;
		}

		public string Message { get; private set; }

		public int? CompletedSteps { get; private set; }

		public int? TotalSteps { get; private set; }
	}
}
