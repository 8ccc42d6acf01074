// The legacy Web API's answer to a file write (FileIO BeginFill / FileFill), written from its callers.
namespace Relativity.Transfer
{
	using System;
	using System.ComponentModel;
	using System.Xml.Serialization;

	/// <remarks/>
	[Serializable]
	[DesignerCategory("code")]
	[XmlType(Namespace = UserManager.ServiceNamespace)]
	public class IoResponse
	{
		/// <remarks/>
		public string Filename { get; set; }

		/// <remarks/>
		public bool Success { get; set; }

		/// <remarks/>
		public string ErrorMessage { get; set; }

		/// <remarks/>
		public string ErrorText { get; set; }
	}
}
