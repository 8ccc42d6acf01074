namespace Relativity.Services
{
	/// <summary>
	/// The state of the delete
	/// </summary>
	public class DeleteProcessStateProgress
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DeleteProcessStateProgress"/> class.
		/// </summary>
		public DeleteProcessStateProgress()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DeleteProcessStateProgress"/> class.
		/// </summary>
		/// <param name="totalOperations">The total operations.</param>
		/// <param name="operationsCompleted">The operations completed.</param>
		public DeleteProcessStateProgress(int totalOperations, int operationsCompleted)
		{
			// Neither value is checked, so completed may exceed total or be negative.
			this.TotalOperations = totalOperations;
			this.OperationsCompleted = operationsCompleted;
		}

		/// <summary>
		/// Gets the number of operations completed.
		/// </summary>
		/// <value>
		/// The operations completed.
		/// </value>
		public int OperationsCompleted { get; set; }

		/// <summary>
		/// Gets the total operations for the delete.
		/// </summary>
		/// <value>
		/// The total operations.
		/// </value>
		public int TotalOperations { get; set; }
	}

	/// <summary>
	/// The state of the mass move
	/// </summary>
	public class MoveProcessStateProgress
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="MoveProcessStateProgress"/> class.
		/// </summary>
		public MoveProcessStateProgress()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="MoveProcessStateProgress"/> class.
		/// </summary>
		/// <param name="totalOperations">The total operations.</param>
		/// <param name="operationsCompleted">The operations completed.</param>
		public MoveProcessStateProgress(int totalOperations, int operationsCompleted)
		{
			// Same as the delete progress: values are stored as given, with no range check.
			this.TotalOperations = totalOperations;
			this.OperationsCompleted = operationsCompleted;
		}

		/// <summary>
		/// Gets the number of operations completed.
		/// </summary>
		/// <value>
		/// The operations completed.
		/// </value>
		public int OperationsCompleted { get; set; }

		/// <summary>
		/// Gets the total operations for the move.
		/// </summary>
		/// <value>
		/// The total operations.
		/// </value>
		public int TotalOperations { get; set; }
	}

    /// <summary>
    /// The state of the process with a total documents
    /// </summary>
    public class ProcessStateProgress
    {
        /// <summary>
        /// Gets or sets the total documents count
        /// </summary>
        public int TotalCount { get; set; }
    }
}
