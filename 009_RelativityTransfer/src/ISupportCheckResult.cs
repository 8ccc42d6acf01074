namespace Relativity.Transfer
{
	using System.Collections.Generic;

	/// <summary>
	/// Holds the results of support check.
	/// </summary>
	public interface ISupportCheckResult
	{
		/// <summary>
		/// Gets or sets a value indicating whether the support check passed.
		/// </summary>
		bool IsSupported { get; set; }

		/// <summary>
		/// Gets an error message (when possible).
		/// </summary>
		string ErrorMessage { get; }

		/// <summary>
		/// Gets log file lines (when possible).
		/// </summary>
		IReadOnlyList<string> LogFileLines { get; }

		/// <summary>
		/// Gets standard error lines (when possible).
		/// </summary>
		IReadOnlyList<string> StandardError { get; }

		/// <summary>
		/// Gets standard output (when possible).
		/// </summary>
		IReadOnlyList<string> StandardOutput { get; }
	}
}
