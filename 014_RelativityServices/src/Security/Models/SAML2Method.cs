namespace Relativity.Services.Security.Models
{
	/// <summary>
	/// Represents Relativity SAML 2.0 authentication method.
	/// </summary>
	public class SAML2Method
	{
		/// <summary>
		/// Gets or sets the Relativity Idp provider name.
		/// </summary>
		/// <value>The provider name.</value>
		public string ProviderName { get; set; }

		/// <summary>
		/// Gets or sets the Relativity Idp provider user name.
		/// </summary>
		/// <value>The Relativity Idp provider user name.</value>
		public string Subject { get; set; }

		/// <summary>
		/// Gets or sets the method availability indicator.
		/// </summary>
		/// <value>The method availability indicator.</value>
		public bool IsEnabled { get; set; }
	}
}
