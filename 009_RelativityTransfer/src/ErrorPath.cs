namespace Relativity.Transfer
{
	/// <summary>
	/// Represents a path that produced an error during enumeration operations.
	/// </summary>
	public class ErrorPath
	{
		/// <summary>
		/// Gets or sets the path that resulted in an error.
		/// </summary>
		public string Path { get; set; }

		/// <summary>
		/// Gets or sets the reason the path was error, typically an exception message.
		/// </summary>
		public string Reason { get; set; }

		/// <summary>
		/// Initializes a new instance of the <see cref="ErrorPath"/> class.
		/// </summary>
		/// <param name="path">The error path.</param>
		/// <param name="reason">The reason why the path was in error.</param>
		public ErrorPath(string path, string reason)
		{
			// Both values are stored unvalidated and stay settable afterwards.
			this.Path = path;
			this.Reason = reason;
		}
	}
}
