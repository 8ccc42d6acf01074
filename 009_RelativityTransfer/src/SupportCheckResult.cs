namespace Relativity.Transfer
{
	using System.Collections.Generic;

	/// <summary>
	/// A class to determine if the current hardware or network environment is optimal for transfer.
	/// </summary>
	public sealed class SupportCheckResult : ISupportCheckResult
	{
		/// <summary>
		/// The lists are private and exposed read-only, so lines can only be added through the Add
		/// methods and removed only by Clear.
		/// </summary>
		private readonly List<string> standardOutput = new List<string>();

		private readonly List<string> standardError = new List<string>();
		
		private readonly List<string> logFileLines = new List<string>();

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="SupportCheckResult"/> class.
		/// </summary>
		public SupportCheckResult()
		{
			// A new result starts as not supported, and a check has to set IsSupported to true
			// explicitly.
			this.ErrorMessage = null;
			this.IsSupported = false;
		}
		#endregion Constructors

		#region Properties

		/// <summary>
		/// Gets or sets an error message if it was determined that transfer is capable or not.
		/// </summary>
		public string ErrorMessage { get; set; }

		/// <summary>
		/// Gets or sets a value determining if the host is capable for transfer.
		/// </summary>
		public bool IsSupported { get; set; }

		/// <summary>
		/// Gets the log file lines.
		/// </summary>
		public IReadOnlyList<string> LogFileLines => this.logFileLines;

		/// <summary>
		/// Gets the standard error.
		/// </summary>
		public IReadOnlyList<string> StandardError => this.standardError;

		/// <summary>
		/// Gets the standard output.
		/// </summary>
		public IReadOnlyList<string> StandardOutput => this.standardOutput;

		#endregion Properties

		#region Instance Methods

		/// <summary>
		/// Add a line from the log file.
		/// </summary>
		/// <param name="line">A text line from the log file.</param>
		public void AddLogFileLine(string line)
		{
			this.logFileLines.Add(line);
		}

		/// <summary>
		/// Add a line from standard error text.
		/// </summary>
		/// <param name="line">A text line from standard error.</param>
		public void AddStandardError(string line)
		{
			this.standardError.Add(line);
		}

		/// <summary>
		/// Add a line from standard output text.
		/// </summary>
		/// <param name="line">A text line from standard output.</param>
		public void AddStandardOutput(string line)
		{
			this.standardOutput.Add(line);
		}

		/// <summary>
		/// Clears the buffers.
		/// </summary>
		public void Clear()
		{
			// Clear resets the result to the same state as a new instance, so one object can be
			// reused for another check.
			this.ErrorMessage = null;
			this.IsSupported = false;
			this.logFileLines.Clear();
			this.standardError.Clear();
			this.standardOutput.Clear();
		}

		#endregion Instance Methods
	}
}
