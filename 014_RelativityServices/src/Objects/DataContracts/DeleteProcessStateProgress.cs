namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Contains information about the progress for object deletion.
	/// </summary>
	public class DeleteProcessStateProgress
	{
		/// <summary>
		/// This constructor can be used for the service because the no-argument constructor is required for serialization.
		/// </summary>
		public DeleteProcessStateProgress()
		{
		}

		/// <summary>
		/// Creates a new instance of <see cref="DeleteProcessStateProgress" />.
		/// </summary>
		/// <param name="totalOperations">Total number of to-be-deleted objects.</param>
		/// <param name="operationsCompleted">Number of already-deleted objects so far.</param>
		public DeleteProcessStateProgress(int totalOperations, int operationsCompleted)
		{
			// Neither value is validated. OperationsCompleted can be negative or greater than
			// TotalOperations, so compute progress ratios defensively, for example 30 of 120 gives
			// 0.25.
			this.TotalOperations = totalOperations;
			this.OperationsCompleted = operationsCompleted;
		}

		/// <summary>
		/// Gets or sets number of processed operations in process of deletion.
		/// </summary>
		public int OperationsCompleted { get; set; }

		/// <summary>
		/// Gets or sets total number of operations in deletion Process.
		/// </summary>
		public int TotalOperations { get; set; }
	}
}
