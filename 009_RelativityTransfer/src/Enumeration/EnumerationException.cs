using Relativity.Transfer.Resources;
using System;

namespace Relativity.Transfer.Enumeration
{
	/// <summary>
	/// Thrown when the enumeration of a path fails.
	/// </summary>
	[Serializable]
	public class EnumerationException : Exception
	{
		/// <summary>
		/// Creates the exception for a native error the enumeration does not handle.
		/// </summary>
		/// <param name="errorCode">The native (Win32) error code.</param>
		public EnumerationException(int errorCode)
			: this(errorCode, CoreStrings.UnhandledNativeEnumerationExceptionMessage)
		{
		}

		public EnumerationException(int errorCode, string message)
			: base(message)
		{
			this.ErrorCode = errorCode;
		}

		public EnumerationException(string message, Exception innerException)
			: base(message, innerException)
		{
		}

		/// <summary>
		/// Gets the native (Win32) error code the enumeration failed with; 0 when none.
		/// </summary>
		public int ErrorCode { get; }
	}
}
