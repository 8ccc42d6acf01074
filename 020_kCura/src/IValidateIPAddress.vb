''' <summary>
''' Internal contract checking a given IP address string, returning a Boolean.
''' </summary>
Friend Interface IValidateIPAddress
	Function ValidateTrustedIP(ByVal trustedIPAddress As String) As Boolean
End Interface
