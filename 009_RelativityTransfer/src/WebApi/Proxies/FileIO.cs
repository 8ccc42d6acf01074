// The legacy Web API's FileIO.asmx SOAP client, written from its callers with only the methods they call.
namespace Relativity.Transfer
{
	using System;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Web.Services;
	using System.Web.Services.Description;
	using System.Web.Services.Protocols;

	/// <remarks/>
	[DebuggerStepThrough]
	[DesignerCategory("code")]
	[WebServiceBinding(Name = "FileIOSoap", Namespace = UserManager.ServiceNamespace)]
	public class FileIO : SoapHttpClientProtocol
	{
		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "GetBcpSharePath", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public string GetBcpSharePath(int caseContextArtifactID)
		{
			object[] results = this.Invoke("GetBcpSharePath", new object[] { caseContextArtifactID });
			return (string)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginGetBcpSharePath(int caseContextArtifactID, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("GetBcpSharePath", new object[] { caseContextArtifactID }, callback, asyncState);
		}

		/// <remarks/>
		public string EndGetBcpSharePath(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (string)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "GetBcpShareSpaceReport", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public string[][] GetBcpShareSpaceReport(int caseContextArtifactID)
		{
			object[] results = this.Invoke("GetBcpShareSpaceReport", new object[] { caseContextArtifactID });
			return (string[][])results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginGetBcpShareSpaceReport(int caseContextArtifactID, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("GetBcpShareSpaceReport", new object[] { caseContextArtifactID }, callback, asyncState);
		}

		/// <remarks/>
		public string[][] EndGetBcpShareSpaceReport(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (string[][])results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "ValidateBcpShare", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public bool ValidateBcpShare(int caseContextArtifactID)
		{
			object[] results = this.Invoke("ValidateBcpShare", new object[] { caseContextArtifactID });
			return (bool)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginValidateBcpShare(int caseContextArtifactID, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("ValidateBcpShare", new object[] { caseContextArtifactID }, callback, asyncState);
		}

		/// <remarks/>
		public bool EndValidateBcpShare(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (bool)results[0];
		}
	}
}
