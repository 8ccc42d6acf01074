namespace Relativity.Services.Objects.DataContracts
{
	/// <summary>
	/// Represents a text field error.
	/// </summary>
	public class TextFieldError
	{
		/// <summary>
		/// Gets or sets the error message for the field if and error occurs. If no error occurs errormessage is NULL.
		/// </summary>
		public string ErrorMessage { get; set; }
	}
}
