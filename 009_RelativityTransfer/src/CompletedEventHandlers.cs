namespace Relativity.Transfer
{
	using System.CodeDom.Compiler;
	using System.ComponentModel;

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void IsAuditingEnabledCompletedEventHandler(object sender, IsAuditingEnabledCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void IsImportEmailNotificationEnabledCompletedEventHandler(object sender, IsImportEmailNotificationEnabledCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void LoggedInCompletedEventHandler(object sender, LoggedInCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void LoginCompletedEventHandler(object sender, LoginCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void LoginWithAuthenticationTokenCompletedEventHandler(object sender, LoginWithAuthenticationTokenCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void LogoutCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void PingCompletedEventHandler(object sender, PingCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void ReadFileAsStringCompletedEventHandler(object sender, ReadFileAsStringCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void ReceiveTextCompletedEventHandler(object sender, ReceiveTextCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RemoveFillCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RemoveTempFileCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RepositoryVolumeMaxCompletedEventHandler(object sender, RepositoryVolumeMaxCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RetrieveAllAssignableInCaseCompletedEventHandler(object sender, RetrieveAllAssignableInCaseCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RetrieveCurrencySymbolCompletedEventHandler(object sender, RetrieveCurrencySymbolCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RetrieveRdcConfigurationCompletedEventHandler(object sender, RetrieveRdcConfigurationCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void RetrieveRelativityVersionCompletedEventHandler(object sender, RetrieveRelativityVersionCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void UpdateDefaultRedactionTextCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void UpdateImageViewerDefaultViewModeCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void UpdateOIXDocumentModeCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void UpdateSelectedMarkupSetArtifactIDCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void ValidateBcpShareCompletedEventHandler(object sender, ValidateBcpShareCompletedEventArgs e);

	[GeneratedCode("wsdl", "4.6.1055.0")]
	public delegate void ValidateSuccessfulLoginCompletedEventHandler(object sender, ValidateSuccessfulLoginCompletedEventArgs e);
}
