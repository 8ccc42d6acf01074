namespace Relativity.Services.Objects.DataContracts
{
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Describes the status of a single event handler. This is useful when the result of an operation
	/// is invoked by multiple event handlers, so that each event handler can individually report its result.
	/// </summary>
	[SuppressMessage("Relativity.CodeQuality", "RELA2008: The names of properties or parameters used in a binding/serialization must match the property name defined when serializing", Justification = "We want the serialized property to match the private field name exactly, so we won't change it.")]
	public class EventHandlerStatus
	{
		/// <summary>
		/// Gets or sets a value indicating whether the event handler completed successfully.
		/// </summary>
		public bool Success { get; set; }

		/// <summary>
		/// Gets or sets the message associated with the result of execution of the event handler.
		/// </summary>
		public string Message { get; set; }
	}
}
