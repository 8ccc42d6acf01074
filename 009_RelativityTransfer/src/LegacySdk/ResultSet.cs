using Relativity.Services.Exceptions;

namespace Relativity.DataTransfer.Legacy.SDK.ImportExport.V1
{
	/// <summary>
	/// A legacy service's answer: its value, or the message of the failure.
	/// </summary>
	public interface IResultSet<T>
	{
		/// <summary>
		/// Gives the value, or throws a <see cref="ServiceException"/> with the message when the call failed.
		/// </summary>
		T Unwrap();
	}

	/// <summary>
	/// The answer as the service sends it.
	/// </summary>
	public class ResultSet<T> : IResultSet<T>
	{
		public bool Success { get; set; }

		public string Message { get; set; }

		public T Value { get; set; }

		public T Unwrap()
		{
			if (!this.Success)
			{
				throw new ServiceException(this.Message);
			}

			return this.Value;
		}
	}
}
