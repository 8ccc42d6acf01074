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
			// Invoke finds the SOAP action and message layout through the method whose name it is
			// given, so the string must match this method's name. The array holds the arguments in
			// the order of its parameters.
			object[] results = this.Invoke("GetBcpSharePath", new object[] { caseContextArtifactID });
			// results[0] holds the deserialized return value, read as this method's declared
			// return type, so the cast matches what the serializer produced.
			return (string)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginGetBcpSharePath(int caseContextArtifactID, AsyncCallback callback, object asyncState)
		{
			// Starts the same GetBcpSharePath call without blocking. The callback runs when the
			// reply arrives, and asyncState is handed back on the IAsyncResult.
			return this.BeginInvoke("GetBcpSharePath", new object[] { caseContextArtifactID }, callback, asyncState);
		}

		/// <remarks/>
		public string EndGetBcpSharePath(IAsyncResult asyncResult)
		{
			// EndInvoke waits for the call if it is still running and rethrows any error from it,
			// so it must get the IAsyncResult that BeginGetBcpSharePath returned.
			object[] results = this.EndInvoke(asyncResult);
			return (string)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "GetBcpShareSpaceReport", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public string[][] GetBcpShareSpaceReport(int caseContextArtifactID)
		{
			object[] results = this.Invoke("GetBcpShareSpaceReport", new object[] { caseContextArtifactID });
			// The report is a jagged string array whose layout the server decides; this client
			// only casts it.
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
			// The answer is a single bool in results[0].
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

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "BeginFill", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public IoResponse BeginFill(int caseContextArtifactID, byte[] b, string documentDirectory, string fileName)
		{
			// Here BeginFill is the web method's own name, not the async pattern. This call sends
			// the bytes b with the directory and file name and blocks until the IoResponse
			// arrives.
			object[] results = this.Invoke("BeginFill", new object[] { caseContextArtifactID, b, documentDirectory, fileName });
			return (IoResponse)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginBeginFill(int caseContextArtifactID, byte[] b, string documentDirectory, string fileName, AsyncCallback callback, object asyncState)
		{
			// The async wrapper adds its own Begin and End prefixes to the BeginFill web method,
			// which gives BeginBeginFill and EndBeginFill. The name passed to BeginInvoke stays
			// the web method's.
			return this.BeginInvoke("BeginFill", new object[] { caseContextArtifactID, b, documentDirectory, fileName }, callback, asyncState);
		}

		/// <remarks/>
		public IoResponse EndBeginFill(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (IoResponse)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "FileFill", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public IoResponse FileFill(int caseContextArtifactID, string documentDirectory, string fileName, byte[] b)
		{
			// The argument array follows this method's parameter order, which puts the bytes last,
			// unlike BeginFill.
			object[] results = this.Invoke("FileFill", new object[] { caseContextArtifactID, documentDirectory, fileName, b });
			// The reply is read into an IoResponse, whose Filename, Success and error text come
			// from the matching XML elements.
			return (IoResponse)results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginFileFill(int caseContextArtifactID, string documentDirectory, string fileName, byte[] b, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("FileFill", new object[] { caseContextArtifactID, documentDirectory, fileName, b }, callback, asyncState);
		}

		/// <remarks/>
		public IoResponse EndFileFill(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (IoResponse)results[0];
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "RemoveFill", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public void RemoveFill(int caseContextArtifactID, string documentDirectory, string fileName)
		{
			// The web method returns nothing, so the results from Invoke are dropped. A server
			// fault still surfaces as an exception from Invoke.
			this.Invoke("RemoveFill", new object[] { caseContextArtifactID, documentDirectory, fileName });
		}

		/// <remarks/>
		public IAsyncResult BeginRemoveFill(int caseContextArtifactID, string documentDirectory, string fileName, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("RemoveFill", new object[] { caseContextArtifactID, documentDirectory, fileName }, callback, asyncState);
		}

		/// <remarks/>
		public void EndRemoveFill(IAsyncResult asyncResult)
		{
			// There is no value to return, but this call must still be made to finish the call and
			// surface any error it raised.
			this.EndInvoke(asyncResult);
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "RemoveTempFile", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public void RemoveTempFile(int caseContextArtifactID, string fileName)
		{
			// Only the workspace id and the file name are sent; this message carries no directory.
			this.Invoke("RemoveTempFile", new object[] { caseContextArtifactID, fileName });
		}

		/// <remarks/>
		public IAsyncResult BeginRemoveTempFile(int caseContextArtifactID, string fileName, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("RemoveTempFile", new object[] { caseContextArtifactID, fileName }, callback, asyncState);
		}

		/// <remarks/>
		public void EndRemoveTempFile(IAsyncResult asyncResult)
		{
			this.EndInvoke(asyncResult);
		}

		/// <remarks/>
		[SoapDocumentMethod(UserManager.ServiceNamespace + "GetDefaultRepositorySpaceReport", RequestNamespace = UserManager.ServiceNamespace, ResponseNamespace = UserManager.ServiceNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public string[][] GetDefaultRepositorySpaceReport(int caseContextArtifactID)
		{
			// Same call shape as GetBcpShareSpaceReport, and the result is cast the same way.
			object[] results = this.Invoke("GetDefaultRepositorySpaceReport", new object[] { caseContextArtifactID });
			return (string[][])results[0];
		}

		/// <remarks/>
		public IAsyncResult BeginGetDefaultRepositorySpaceReport(int caseContextArtifactID, AsyncCallback callback, object asyncState)
		{
			return this.BeginInvoke("GetDefaultRepositorySpaceReport", new object[] { caseContextArtifactID }, callback, asyncState);
		}

		/// <remarks/>
		public string[][] EndGetDefaultRepositorySpaceReport(IAsyncResult asyncResult)
		{
			object[] results = this.EndInvoke(asyncResult);
			return (string[][])results[0];
		}
	}
}
