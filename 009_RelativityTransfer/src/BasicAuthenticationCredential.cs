using System;
using System.Diagnostics;
using System.Net;
using System.Text;
using Polly;
using Relativity.Services.ServiceProxy;
namespace Relativity.Transfer
{
	using System.Diagnostics.CodeAnalysis;
	using System.Diagnostics.Contracts;
	/// <summary>
	/// Represents a basic auth based credential, typically used for an HTTP header.
	/// </summary>
#pragma warning disable SA1649 // File name must match first type name
	public class BasicAuthenticationCredential : IHttpCredential
#pragma warning restore SA1649 // File name must match first type name
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BasicAuthenticationCredential"/> class.
		/// </summary>
		public BasicAuthenticationCredential()
			: this(null, null)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BasicAuthenticationCredential"/> class with the specified authentication header to use for every request.
		/// </summary>
		/// <param name="userName">The user name.</param>
		/// <param name="password">The password.</param>
		public BasicAuthenticationCredential(string userName, string password)
		{
			// Either value may be null; the parameterless constructor passes both as null.
			this.UserName = userName;
			this.Password = password;
		}

		/// <summary>
		/// Gets or sets the user name.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public string UserName { get; set; }

		/// <summary>
		/// Gets or sets the password.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		public string Password { get; set; }

		/// <summary>
		/// Gets the authentication header.
		/// </summary>
		/// <returns>The concatenated user name and password, encoded, and formatted.</returns>
		public string GetAuthenticationHeader()
		{
			// A colon inside the user name would make the header ambiguous, since the name and
			// password are joined by the first colon.
			var concatenated = $"{this.UserName}:{this.Password}";
			// ASCII encoding turns non-ASCII characters into '?', so such names or passwords
			// change in the header.
			return $"Basic {Convert.ToBase64String(Encoding.ASCII.GetBytes(concatenated))}";
		}

		/// <summary>
		/// Creates the <see cref="ICredentials"/> object for use in the legacy WebAPI SDK.
		/// </summary>
		/// <returns>The new credentials.</returns>
		public ICredentials CreateCredentials()
		{
			return new NetworkCredential(this.UserName, this.Password);
		}

		/// <summary>
		/// Creates the Relativity Credentials for use in the Relativity services SDK.
		/// </summary>
		/// <returns>The new Relativity credentials.</returns>
		[SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Fixing the coupling would be a large effort, fine for now.")]
		public Services.ServiceProxy.Credentials CreateRelativityCredentials()
		{
			return new UsernamePasswordCredentials(this.UserName, this.Password);
		}

		/// <summary>
		/// Performs a copy of this object.
		/// </summary>
		/// <returns>The copied object</returns>
		public IHttpCredential DeepCopy()
		{
			// Strings are immutable, so copying the two references gives an independent
			// credential.
			return new BasicAuthenticationCredential(this.UserName, this.Password);
		}

		/// <summary>
		/// Updates the credentials.
		/// </summary>
		/// <remarks>Does not do anything in this implementation.</remarks>
		public void RefreshCredentials()
		{
		}
	}
}
