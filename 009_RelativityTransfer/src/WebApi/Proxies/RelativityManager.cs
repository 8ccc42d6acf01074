// The legacy Web API's RelativityManager.asmx SOAP client, written from its callers with only the methods they call.
namespace Relativity.Transfer
{
	using System;
	using System.ComponentModel;
	using System.Data;
	using System.Diagnostics;
	using System.Web.Services;
	using System.Web.Services.Description;
	using System.Web.Services.Protocols;

	/// <remarks/>
	[DebuggerStepThrough]
	[DesignerCategory("code")]
	[WebServiceBinding(Name = "RelativityManagerSoap", Namespace = UserManager.ServiceNamespace)]
	public class RelativityManager : SoapHttpClientProtocol
	{
		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "RetrieveRdcConfiguration", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public DataSet RetrieveRdcConfiguration()
		{
			// The web method takes no parameters, so an empty argument array is passed. The reply
			// is read into a DataSet whose tables and columns the server defines.
			object[] results = this.Invoke("RetrieveRdcConfiguration", new object[0]);
			return (DataSet)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginRetrieveRdcConfiguration(AsyncCallback callback, object asyncState)
		{
			// Asynchronous form of the same call. EndRetrieveRdcConfiguration must receive the
			// IAsyncResult returned here.
			return this.BeginInvoke("RetrieveRdcConfiguration", new object[0], callback, asyncState);
		}

		/// <remarks/>
		public DataSet EndRetrieveRdcConfiguration(IAsyncResult asyncResult)
		{
			// EndInvoke blocks until the reply arrives and rethrows any fault raised by the call.
			object[] results = this.EndInvoke(asyncResult);
			return (DataSet)results[0];
		}
	}
}
