namespace kCura.Windows.Process
{
	/// <summary>
	/// The kind of a StatusEventArgs: a status message, a progress step, a warning or an error.
	/// </summary>
	public enum EventType
	{
		Status,
		Progress,
		Warning,
		Error
	}
}
