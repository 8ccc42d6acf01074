namespace Relativity.Services.ServiceProxy
{
	/// <summary>
	/// What a service proxy authenticates with.
	/// </summary>
	public abstract class Credentials
	{
	}

	/// <summary>
	/// Basic authentication with a user name and password.
	/// </summary>
	public class UsernamePasswordCredentials : Credentials
	{
		public UsernamePasswordCredentials(string username, string password)
		{
			this.Username = username;
			this.Password = password;
		}

		public string Password { get; }

		public string Username { get; }
	}

	/// <summary>
	/// The Windows identity of the process.
	/// </summary>
	public class IntegratedAuthCredentials : Credentials
	{
	}
}
