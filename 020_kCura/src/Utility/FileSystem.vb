' Queries WMI's Win32_Share class on a given machine for the local folder path behind a named
' share.
Imports System.Management

Namespace Utility
	Public Class FileSystem

		Public Shared Function GetShareLocalPath(ByVal machineName As String, ByVal shareName As String) As String
			Dim returnString As String = ""
			' Escaping keeps the name inside the quoted WQL literal, and a null name becomes
			' empty.
			Dim escapedShareName As String = If(shareName, "").Replace("\", "\\").Replace("'", "\'")
			Dim objSelect = New System.Management.ObjectQuery("SELECT path FROM Win32_Share WHERE name = '" & escapedShareName & "'")
			Dim objSearch As New System.Management.ManagementObjectSearcher(New System.Management.ManagementScope("\\" & machineName & "\root\cimv2", New ConnectionOptions), objSelect)
			' Only the first match is used; with no match the empty string is returned.
			For Each objSys As ManagementObject In objSearch.Get
				returnString = objSys.Item("Path").ToString
				Exit For
			Next
			objSearch.Dispose()
			Return returnString
		End Function

	End Class
End Namespace
