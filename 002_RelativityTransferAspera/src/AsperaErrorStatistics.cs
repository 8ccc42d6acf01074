namespace Relativity.Transfer.Aspera
{
	using global::Aspera.Transfer;

	/// <summary>
	///     Encapsulates Aspera statistics-related operations.
	/// </summary>
	internal class AsperaErrorStatistics
	{
		/// <summary>
		///     Checks if the supplied Aspera session statistics should be treated as a fatal error.
		/// </summary>
		/// <param name="statistics">The session statistics.</param>
		/// <returns><c>true</c> if the session statistics should be treated as a fatal error; otherwise, <c>false</c>.</returns>
		public static bool IsFatal(SessionStats statistics)
		{
			// Authentication and license failures cannot succeed on retry, so either one makes the
			// whole session fatal. Every other code, including NoError, is non-fatal.
			if (AsperaErrorHelper.IsAuthenticationError(statistics.ErrorCode))
			{
				return true;
			}

			if (AsperaErrorHelper.IsLicenseError(statistics.ErrorCode))
			{
				return true;
			}

			return false;
		}

		/// <summary>
		///     Checks if the state represented by the supplied file statistics is valid.
		/// </summary>
		/// <param name="statistics">The file statistics.</param>
		/// <returns><c>true</c> if the statistics represent a state that is valid; otherwise, <c>false</c>.</returns>
		public static bool IsValid(FileStats statistics)
		{
			// Running, Preparing, Failed and Completed are accepted. Every other FileState value,
			// including any added later to the enum, returns false.
			FileState state = statistics.state;

			if (state == FileState.Running)
			{
				return true;
			}

			if (state == FileState.Preparing)
			{
				return true;
			}

			if (state == FileState.Failed)
			{
				return true;
			}

			if (state == FileState.Completed)
			{
				return true;
			}

			return false;
		}
	}
}
