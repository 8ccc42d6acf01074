namespace Relativity.Transfer.Exceptions
{
	using System;
	using System.Globalization;

	/// <summary>
	/// Thrown when a file share's UNC path does not follow the naming convention (no "Files" part).
	/// </summary>
	[Serializable]
	public class FileshareConfigurationException : Exception
	{
		public FileshareConfigurationException(string uncPath)
			: base(string.Format(CultureInfo.CurrentCulture, "The '{0}' file share path does not follow the naming convention: it has no 'Files' part.", uncPath))
		{
			this.UncPath = uncPath;
		}

		public string UncPath { get; }
	}
}
