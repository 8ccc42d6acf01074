namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents the sample details returned from a query request.
	/// </summary>
	public class SampleDetails
	{
		/// <summary>
		/// Gets or sets actual sample size being returned in the results.
		/// </summary>
		public int? SampleSize { get; set; }

		/// <summary>
		/// Gets or sets total number of docs the sampling algorithm determined there are in the universe to sample from.
		/// </summary>
		public int? UniverseSize { get; set; }

		/// <summary>
		/// Gets or sets token identify the result set and can be used on subsequent queries to this API.
		/// </summary>
		public string Token { get; set; }
	}
}
