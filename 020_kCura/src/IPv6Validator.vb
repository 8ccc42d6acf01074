' Accepts a trusted entry only when it parses as an IPv6 address equal to the stored client
' address. Masks, ranges and wildcards are not handled.
Imports System.Net

Friend Class IPv6Validator
	Implements IValidateIPAddress

	Private ReadOnly _clientIPAddress As IPAddress

	Public Sub New(ByVal clientIPAddress As IPAddress)
		_clientIPAddress = clientIPAddress
	End Sub

	Public Function ValidateTrustedIP(ByVal trustedIPAddress As String) As Boolean Implements IValidateIPAddress.ValidateTrustedIP
		Dim attemptedIPAddress As IPAddress = New IPAddress(New Byte(15) {})
		Return IPAddress.TryParse(trustedIPAddress, attemptedIPAddress) AndAlso (attemptedIPAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6) AndAlso (attemptedIPAddress.Equals(_clientIPAddress))
	End Function
End Class
