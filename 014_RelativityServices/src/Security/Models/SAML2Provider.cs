using System;

namespace Relativity.Services.Security.Models
{
	/// <summary>
	/// SAML 2.0 Service Provider initializer structure - using hosted Service Provider, binding is Redirect.
	/// </summary>
	public class SAML2Provider
	{
		/// <summary>
		/// Gets or sets the Idp 2.0 provider name. This is visible for Relativity users.
		/// </summary>
		/// <value>
		/// The provider's name, case ignored, must be unique in Relativity system.
		/// </value>
		public string Name { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 provider description. This is visible for Relativity users.
		/// </summary>
		/// <value>
		/// The provider's description.
		/// </value>
		public string Description { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 provider enabled sate. This is visible for Relativity users.
		/// </summary>
		/// <value>
		/// The provider's enabled indicator.
		/// </value>
		public bool IsEnabled { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 issuer or client identification. Is presented to the Idp in the request.
		/// </summary>
		/// <value>
		/// The issuer.
		/// </value>
		public string Issuer { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 audience URL.
		/// </summary>
		/// <value>
		/// The audience.
		/// </value>
		public string Audience { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 sign-on URL. Relativity will redirect to this URL when sign in is required.
		/// </summary>
		/// <value>
		/// The redirect URI.
		/// </value>
		public Uri RedirectUri { get; set; }

		/// <summary>
		/// Gets or sets the Idp 2.0 provider certificate.
		/// </summary>
		/// <value>
		/// The certificate.
		/// </value>
		public string Certificate { get; set; }

		/// <summary>
		/// Gets or sets the type of claim are to be used as subject for authentication in Relativity.
		/// </summary>
		/// <value>
		/// The type of the subject claim <see cref="System.Security.Claims.ClaimTypes" />.
		/// </value>
		public string SubjectClaimType { get; set; }
	}
}
