/*
 * Enumerates authentication provider kinds with explicit integers from 0 to 7 and display labels
 * in Description attributes.
 */
namespace Relativity.Services.Security.Models
{
	using System.ComponentModel;

	/// <summary>
	/// Authentication provider type.
	/// </summary>
	public enum ProviderType
	{
		/// <summary>
		/// Zero value, so an unset ProviderType field defaults to None.
		/// </summary>
		[Description("None")]
		None = 0,

		[Description("Active Directory")]
		ActiveDirectory = 1,

		[Description("Client Certificate")]
		ClientCertificate = 2,

		[Description("Integrated Authentication")]
		IntegratedAuthentication = 3,

		[Description("Password")]
		Password = 4,

		[Description("RSA")]
		RSA = 5,

		[Description("OpenID Connect")]
		OpenIDConnect = 6,

		[Description("SAML2")]
		SAML2 = 7
	}
}
