namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents options that may be applied when performing an update.
	/// </summary>
	public class UpdateOptions : OperationOptions
	{
		/// <summary>
		/// Gets or sets the behavior to apply when a field is already populated.
		/// </summary>
		public FieldUpdateBehavior UpdateBehavior { get; set; }
	}
}
