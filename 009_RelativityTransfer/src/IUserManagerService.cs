namespace Relativity.Transfer
{
	using System;

	/// <summary>
	/// Encapsulate Relativity authentication.
	/// </summary>
	public interface IUserManagerService : IDisposable
	{
		/// <summary>
		/// Gets a description of a client transfer connection to Relativity.
		/// </summary>
		RelativityConnectionInfo ConnectionInfo { get; }

		/// <summary>
		/// Gets a security token that can be used in Distributed SDK.
		/// </summary>
		string DistributedToken { get; }

		/// <summary>
		/// Gets or sets a maximum number of retry attempts before a communication failure should be reported.
		/// </summary>
		int MaxRetryAttempts { get; set; }

		/// <summary>
		/// Gets or sets a maximum amount of time in seconds before a communication failure should be reported.
		/// </summary>
		double TimeoutSeconds { get; set; }

		/// <summary>
		/// Performs a login with <see cref="ConnectionInfo"/>.
		/// </summary>
		/// <exception cref="Exception">
		/// Login failed.
		/// </exception>
		void Login();
	}
}
