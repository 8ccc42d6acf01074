namespace Relativity.Services.Batching
{
	/// <summary>
	/// Where a batch stands in review.
	/// </summary>
	public enum BatchStatus
	{
		Pending,
		InProgress,
		Completed
	}
}
