namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Describes current information about the progress of an ongoing mass operation.
	/// </summary>
	public class MassOperationsStateProgress
	{
		/// <summary>
		/// Gets or sets the percentage of the operation that has completed.
		/// Valid values are in the range from 0-1 inclusive.
		/// </summary>
		public double PercentageComplete { get; set; }
	}
}
