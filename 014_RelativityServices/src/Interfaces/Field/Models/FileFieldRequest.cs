namespace Relativity.Services.Interfaces.Field.Models
{
	/// <summary>
	/// A File type field (aka Image Field)
	/// </summary>
	public class FileFieldRequest : BaseFieldRequest
	{
		/// <summary>
		/// Gets or sets a value indicating whether indicates wrapping to allows on Image field.
		/// </summary>
		public bool Wrapping { get; set; }
	}
}
