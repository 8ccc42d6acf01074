' Decides whether a request's client address matches a list of allowed addresses.
' IsClientIPAddressTrusted splits the allowed list by line and the forwarded chain by comma.
' FindClientIP picks the client from that chain using the configured proxy list, and
' IsClientIPInTrustedIPsWithWildCards checks it against each allowed entry through an IPv4 or IPv6
' validator.
Imports System.Web
Imports System.Collections
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices

Namespace Utility
Public Class TrustedIPHelper
	Public Const TRUSTED_PROXIES_SETTING_NAME As String = "XForwardedForTrustedProxies"

	Shared _config As IDictionary

	''' <summary>
	''' _config is shared, so the first read caches the configuration for every instance. A missing
	''' section becomes an empty dictionary, whose lookups return Nothing.
	''' </summary>
	Friend ReadOnly Property Settings As IDictionary
		Get
			If _config Is Nothing Then
				_config = kCura.Config.Manager.GetConfig("kCura.EDDS.Web")
				If _config Is Nothing Then
					_config = New Dictionary(Of String, Object)
				End If
			End If
			Return _config
		End Get
	End Property


	Public Function IsClientIPAddressTrusted(ByVal trustedIPs As String, ByVal forceCheck As Boolean, clientIPAddress As String) As Boolean
		Dim result = False
		' An empty allowed list returns True unless forceCheck is set.
		If String.IsNullOrEmpty(trustedIPs) AndAlso Not forceCheck Then
			result = True
		Else
			Dim trustedIPs2 = trustedIPs.Replace(System.Environment.NewLine, vbCr).Split(Chr(13)).Select(Function(x) x.Trim).ToArray
			Dim trustedProxies As String() = GetTrustedProxies()
			Dim result1 = clientIPAddress.Replace(" ", String.Empty).Split(","c)
			Dim clientIp = FindClientIP(result1, trustedProxies)

			If clientIp IsNot Nothing Then
				result = IsClientIPInTrustedIPsWithWildCards(clientIp, trustedIPs2)
			End If
		End If

		Return result
	End Function


	Private Function GetTrustedProxies() As String()
		Dim trustedProxies = New String() {}
		If Settings(TRUSTED_PROXIES_SETTING_NAME) IsNot Nothing Then
			trustedProxies = CType(Settings(TRUSTED_PROXIES_SETTING_NAME), String).Replace(" ", String.Empty).Split(","c)
		End If
		Return trustedProxies
	End Function


	Private Function FindClientIP(ByVal clientIPAddresses() As String, ByVal trustedProxies As String()) As String
		Dim result As String = Nothing
		' The chain is walked from its last entry backwards, and the first address not in the
		' proxy list is taken. With no proxies configured the last entry is taken. If every entry
		' is a proxy the result is Nothing and the caller returns False.
		For Index = clientIPAddresses.Length - 1 To 0 Step -1
			Dim ipaddress = clientIPAddresses(Index)
			If trustedProxies.Any() Then
				If Not IsClientIPInTrustedIPsWithWildCards(ipaddress, trustedProxies) Then
					result = ipaddress
					Exit For
				End If
			Else
				result = ipaddress
				Exit For
			End If
		Next
		Return result
	End Function

	Public Shared Function IsClientIPInTrustedIPsWithWildCards(ByVal clientIPAddress As String, ByVal trustedIPList As String()) As Boolean
		Dim result As Boolean = False
		Dim temp As IPAddress = New IPAddress(New Byte(3) {})

		' Loopback names, "::1" and this machine's name match without consulting the list.
		Dim localHosts As String() = {"localhost", IPAddress.Loopback.ToString, Environment.MachineName, "::1"}
		If localHosts.Contains(clientIPAddress) Then
			result = True
		Else
			Dim validator As IValidateIPAddress = GetValidator(clientIPAddress)
			For Each trustedIP As String In trustedIPList
				If validator.ValidateTrustedIP(trustedIP) Then
					result = True
					Exit For
				End If
			Next
		End If

		Return result
	End Function

	Private Shared Function GetValidator(ByVal clientIPAddress As String) As IValidateIPAddress
		Dim result As IValidateIPAddress = Nothing
		Dim temp As IPAddress = New IPAddress(New Byte(3) {})
		' Only parsed IPv6 addresses get IPv6Validator; everything else, including host names,
		' goes to IPv4Validator as text.
		If IPAddress.TryParse(clientIPAddress, temp) AndAlso temp.AddressFamily = AddressFamily.InterNetworkV6 Then
			result = New IPv6Validator(temp)
		Else
			result = New IPv4Validator(clientIPAddress)
		End If
		Return result
	End Function

End Class
End Namespace
