namespace Relativity.Transfer.Enumeration
{
	/// <summary>
	/// A path the enumeration left out, with the reason.
	/// </summary>
	public class EnumerationIssue
	{
		public EnumerationIssue(string path, string message)
		{
			this.Path = path;
			this.Message = message;
		}

		/// <summary>
		/// Gets the path left out.
		/// </summary>
		public string Path { get; }

		/// <summary>
		/// Gets the reason the path was left out.
		/// </summary>
		public string Message { get; }
	}
}
