namespace Relativity.Services
{
	using System;

	/// <summary>
	/// The sample parameters.
	/// </summary>
	public class SampleParameters
	{
		/// <summary>
		/// the existing sample token to use to generate sample records
		/// </summary>
		public Guid ExistingToken { get; set; }

		/// <summary>
		/// Gets or sets the margin of error.
		/// </summary>
		/// <value>
		/// The margin of error.
		/// </value>
		public decimal MarginOfError { get; set; }

		/// <summary>
		/// Gets or sets the confidence level.
		/// </summary>
		/// <value>
		/// The confidence level.
		/// </value>
		public decimal ConfidenceLevel { get; set; }

		/// <summary>
		/// Gets or sets the size of the fixed sample.
		/// </summary>
		/// <value>
		/// The size of the fixed sample.
		/// </value>
		public int FixedSampleSize { get; set; }

		/// <summary>
		/// Gets or sets the sampling percentage.
		/// </summary>
		/// <value>
		/// The sampling percentage.
		/// </value>
		public decimal SamplingPercentage { get; set; }
	}
}
