namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Describes the result of mass deleting objects from a mass delete operation.
	/// </summary>
	public class MassDeleteResult
	{
		/// <summary>
		/// Gets or sets the report detailing the object deletions.
		/// </summary>
		public DeleteReport Report { get; set; }

		/// <summary>
		/// Gets or sets whether the mass delete process was successful.
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// Gets or sets a message describing any problems that occurred during the mass delete process, or
		/// if no problems occurred, a success message.
		/// </summary>
		public string Message { get; set; }
	}
}
