namespace Relativity.Services.Objects.DataContracts
{
	using System;

	/// <summary>
	/// Represents the parameters used when creating a sample from a set of query results.
	/// </summary>
	public class SampleParameters
	{
		/// <summary>
		/// Gets or sets existingToken if specified returns the same sample that was created which is later resurrected using the token.
		/// </summary>
		public Guid? ExistingToken { get; set; }

		/// <summary>
		/// Gets or sets when specified and used with ConfidenceLevel it will be used to derived the FixedSampleSize on on the fly.
		/// </summary>
		public decimal MarginOfError { get; set; }

		/// <summary>
		/// Gets or sets when specified and used with MarginOfError it will be used to derived the FixedSampleSize on on the fly.
		/// </summary>
		public decimal ConfidenceLevel { get; set; }

		/// <summary>
		/// Gets or sets size of the random sample that will be returned by the query request (it is derived on the fly if a MarginOfError and ConfidenceLevel are specified).
		/// </summary>
		public int FixedSampleSize { get; set; }

		/// <summary>
		/// Gets or sets bON'T specify BOTH. WHICHEVER YOU SPECIFY IS USED IS THE SAMPLING ALORITHM USED - NOTE: IF TWO RESULT SET QUERIES ARE PERFORMED USING THE SAME SAMPLING TYPE PARAMETERS THEY SHOULD RETURN THE IDENTICAL SAMPLES (THIS IS DONE BY HASHING THE ARTIFACTID TO DETERMINE WHICH FIXED OR PCT SAMPLE THE SEARCH HIT FALLS IN - IF IT FALLS IN THE SAMPLE THE DOCUMENT IS RETURNED).
		/// </summary>
		public decimal SamplingPercentage { get; set; }
	}
}
