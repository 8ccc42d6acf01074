namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents options that may be applied when performing a mass update operation.
	/// </summary>
	public class MassUpdateOptions
	{
		/// <summary>
		/// Gets or sets the behavior to apply when a field is already populated.
		/// If field update behavior is not provided, it will be treated as "Replace", any existing values will be replaced..
		/// </summary>
		public FieldUpdateBehavior UpdateBehavior { get; set; }
	}
}
