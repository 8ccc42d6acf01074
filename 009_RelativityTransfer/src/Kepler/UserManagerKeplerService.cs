namespace Relativity.Transfer.Kepler
{
	/// <summary>
	/// Defines base methods for interaction with Relativity User Manager.
	/// </summary>
	internal sealed class UserManagerKeplerService : IUserManagerService
	{
		/// <summary>
		/// Gets the Relativity connection info.
		/// </summary>
		public RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets the distributed token.
		/// </summary>
		public string DistributedToken { get; }

		/// <summary>
		/// Gets or sets the maximum number of retry attempts.
		/// </summary>
		public int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets the timeout in seconds.
		/// </summary>
		public double TimeoutSeconds { get; set; }

		/// <summary>
		/// Causes Relativity user to login.
		/// </summary>
		public void Login()
		{
		}

		/// <summary>
		/// Holds no resources to release.
		/// </summary>
		public void Dispose()
		{
		}
	}
}
