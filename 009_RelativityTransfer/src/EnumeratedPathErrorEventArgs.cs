namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Provides contextual data for the <see cref="PathEnumerator.EnumeratedPathsErrorEvent"/> event.
	/// </summary>
	public class EnumeratedPathErrorEventArgs : EventArgs
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="EnumeratedPathErrorEventArgs"/> class.
		/// </summary>
		/// <param name="path">The client path where the operation resulting in the error was attempted.</param>
		/// <param name="error">The error raised during the enumeration operation.</param>
		public EnumeratedPathErrorEventArgs(string path, Exception error)
		{
			// Neither argument is validated, so either may be null.
			this.Path = path;
			this.Error = error;
		}

		/// <summary>
		/// Gets the error raised during the enumeration operation.
		/// </summary>
		public Exception Error { get; }

		/// <summary>
		/// Gets the client path where the operation resulting in the error was attempted.
		/// </summary>
		public string Path { get; }
	}
}
