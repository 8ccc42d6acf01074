' Declares identifiers for encrypted settings, numbered zero through three in order.
Namespace Constant

	Public Enum RelativityEncryptedKeys
		IdentityServerCertificate = 0
		IdentityServerCertificateStage = 1
		IdentityServerCertificateValidations = 2
		CredentialKey = 3
	End Enum

End Namespace
