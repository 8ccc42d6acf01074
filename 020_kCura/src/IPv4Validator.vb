' Checks a client IPv4 string against one trusted entry, which may be an exact address, a CIDR
' prefix, a dotted mask, bracketed octet ranges or a VB Like wildcard. The client address is
' stored at construction. ValidateTrustedIP strips any ":port" from it and then dispatches on the
' shape of the entry. Mask checks compare both addresses as unsigned integers with the first octet
' most significant.
Imports System.Net
Imports System.Net.Sockets

Friend Class IPv4Validator
	Implements IValidateIPAddress

	Private ReadOnly _clientIPAddress As String

	Public Sub New(ByVal clientIPAddress As String)
		_clientIPAddress = clientIPAddress
	End Sub

	Public Function ValidateTrustedIP(ByVal trustedIPAddress As String) As Boolean Implements IValidateIPAddress.ValidateTrustedIP
		Dim ipIsValid As Boolean = False
		Dim realClientIP As String = TrimPort(_clientIPAddress)

		Dim attemptedIPAddress As IPAddress = New IPAddress(New Byte(3) {})
		If IPAddress.TryParse(trustedIPAddress, attemptedIPAddress) Then
			' A literal address is compared as text against the trimmed client address.
			If trustedIPAddress = realClientIP Then
				ipIsValid = True
			End If
		Else
			' this attempts to find the ip address as a netmask or with a like statement.
			Try
				' An exception from a malformed entry is swallowed in the Catch, which leaves
				' ipIsValid False.
				If trustedIPAddress.Contains("/") Then
					' a 4bytes octet IP with a prefix - e.g., 123.123.123.123/24
					ipIsValid = CheckIPWithCIDR(realClientIP, trustedIPAddress)
				ElseIf trustedIPAddress.Contains("[") Then
					' this sets up a range of allowed ip addresses using hyphens and brackets - e.g., 123.123.123.[10-24]
					ipIsValid = CheckIPWithRange(realClientIP, trustedIPAddress)
				Else
					' this checks if specific octets match using like - e.g., 123.123.*.* 
					ipIsValid = (realClientIP Like trustedIPAddress)
				End If
			Catch

			End Try
		End If
		Return ipIsValid
	End Function

	Friend Function TrimPort(ByVal clientIPAddress As String) As String
		Dim trimmedIPAddress As String = clientIPAddress
		' Everything from the last colon onward is dropped, and a string with no colon is returned
		' unchanged.
		If (clientIPAddress.LastIndexOf(":"c) > -1) Then
			trimmedIPAddress = clientIPAddress.Substring(0, clientIPAddress.LastIndexOf(":"c))
		End If
		Return trimmedIPAddress
	End Function

	Private Function CheckIPWithRange(ByVal clientIPAddress As String, ByVal trustedIP As String) As Boolean
		Dim isMatch As Boolean = True
		Dim trustedIPOctets As String() = trustedIP.Split(New Char() {"."c})
		Dim clientIPOctets As String() = clientIPAddress.Split(New Char() {"."c})
		For i As Integer = 0 To trustedIPOctets.Length - 1
			If trustedIPOctets(i).StartsWith("[") Then
				Dim octetRange As String() = trustedIPOctets(i).Replace("[", "").Replace("]", "").Split(New Char() {"-"c})
				If (CInt(clientIPOctets(i)) >= CInt(octetRange(0))) AndAlso (CInt(clientIPOctets(i)) <= CInt(octetRange(1))) Then Continue For
				isMatch = False
				Exit For
			ElseIf Not clientIPOctets(i).Equals(trustedIPOctets(i)) Then
				isMatch = False
				Exit For
			End If
		Next
		Return isMatch
	End Function

	Private Function CheckIPWithCIDR(ByVal clientIPAddress As String, ByVal trustedIP As String) As Boolean
		Dim isMatch As Boolean = False
		Dim ipPieces As String() = trustedIP.Split(New Char() {"/"c})
		If (ipPieces(1).Contains(".")) Then
			isMatch = CheckIPWithSubnetMask(clientIPAddress, trustedIP)
		Else
			isMatch = CheckIPWithPrefix(clientIPAddress, trustedIP)
		End If
		Return isMatch
	End Function

	Private Function CheckIPWithPrefix(ByVal clientIPAddress As String, ByVal trustedIP As String) As Boolean
		Dim isMatch As Boolean
		Dim clientIPAddressAsUInt As UInteger = GetUIntegerFromIPAddress(clientIPAddress)
		Dim ipPieces As String() = trustedIP.Split(New Char() {"/"c})
		Dim trustedIPAddressAsUInt As UInteger = GetUIntegerFromIPAddress(ipPieces(0))
		' Example: prefix 24 gives &HFFFFFFFF << 8 = &HFFFFFF00, keeping the first three octets.
		' A shift by 32 is taken as a shift by 0, so prefix 0 gets the empty mask directly.
		Dim prefixLength As Integer = CType(ipPieces(1), Integer)
		Dim trustedIPPrefixAsUInt As UInteger = If(prefixLength = 0, 0UI, CType("&Hffffffff", UInteger) << (32 - prefixLength))
		isMatch = ((clientIPAddressAsUInt And trustedIPPrefixAsUInt) = (trustedIPAddressAsUInt And trustedIPPrefixAsUInt))
		Return isMatch
	End Function

	Private Function CheckIPWithSubnetMask(ByVal clientIPAddress As String, ByVal trustedIP As String) As Boolean
		Dim isMatch As Boolean
		Dim clientIPAddressAsUInt As UInteger = GetUIntegerFromIPAddress(clientIPAddress)
		Dim ipPieces As String() = trustedIP.Split(New Char() {"/"c})
		Dim trustedIPAddressAsUInt As UInteger = GetUIntegerFromIPAddress(ipPieces(0))
		Dim trustedSubnetAddressAsUInt As UInteger = GetUIntegerFromIPAddress(ipPieces(1))
		isMatch = ((clientIPAddressAsUInt And trustedSubnetAddressAsUInt) = (trustedIPAddressAsUInt And trustedSubnetAddressAsUInt))
		Return isMatch
	End Function

	Private Function GetUIntegerFromIPAddress(ByVal address As String) As UInteger
		Dim ipAddressBytes As Byte() = IPAddress.Parse(address).GetAddressBytes()
		Array.Reverse(ipAddressBytes)
		Dim ipAddressAsUInt As UInteger = System.BitConverter.ToUInt32(ipAddressBytes, 0)
		Return ipAddressAsUInt
	End Function
End Class
