// The legacy Web API's UserManager.asmx SOAP client, written from its callers with only the methods they call.
namespace Relativity.Transfer
{
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Web.Services;
	using System.Web.Services.Description;
	using System.Web.Services.Protocols;

	/// <remarks/>
	[DebuggerStepThrough]
	[DesignerCategory("code")]
	[WebServiceBinding(Name = "UserManagerSoap", Namespace = UserManager.ServiceNamespace)]
	public class UserManager : SoapHttpClientProtocol
	{
		/// <summary>
		/// The XML namespace of the legacy Web API's messages.
		/// </summary>
		public const string ServiceNamespace = "http://tempuri.org/";

		/// <remarks/>
		[SoapDocumentMethod(ServiceNamespace + "Login", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public bool Login(string emailAddress, string password)
		{
			// The email address and password go into the SOAP body in this order. Success is
			// reported only through the returned bool, and a server fault surfaces as an
			// exception.
			object[] results = this.Invoke("Login", new object[] { emailAddress, password });
			return (bool)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(ServiceNamespace + "GenerateDistributedAuthenticationToken", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public string GenerateDistributedAuthenticationToken()
		{
			// No arguments are sent, hence the empty array. The token comes back as the single
			// string in results[0].
			object[] results = this.Invoke("GenerateDistributedAuthenticationToken", new object[0]);
			return (string)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(ServiceNamespace + "ClearCookiesBeforeLogin", RequestNamespace = ServiceNamespace, ResponseNamespace = ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public void ClearCookiesBeforeLogin()
		{
			// The reply carries no value, so the results are ignored; only a server fault shows,
			// as an exception. SoapHttpClientProtocol keeps cookies between calls only when its
			// CookieContainer is set.
			this.Invoke("ClearCookiesBeforeLogin", new object[0]);
		}
	}
}
