' Builds absolute URL strings from paths and a base URI, tests for a scheme, checks URLs for HTTP
' or HTTPS, and offers filesystem helpers for the folder above the calling assembly.
Imports System.Text.RegularExpressions
Imports System.Web

Namespace Utility
	Public Class URI
		Public Shared Function GetFullyQualifiedPath(ByVal path As String, ByVal baseURI As System.Uri) As String
			If IsPathFullyQualified(path) Then
				' Every path this method returns ends with "/".
				If Not path.EndsWith("/") Then path = path & "/"
				Return path
			End If
			If Not path.StartsWith("/") Then path = "/" & path
			If Not path.EndsWith("/") Then path = path & "/"
			Return baseURI.Scheme & System.Uri.SchemeDelimiter & baseURI.Authority & path
		End Function

		Public Overridable Function GetFullyQualifiedPathInstanced(ByVal path As String, ByVal baseURI As System.Uri) As String
			Return URI.GetFullyQualifiedPath(path, baseURI)
		End Function

		Public Shared Function IsPathFullyQualified(ByVal path As String) As Boolean
			Dim pattern As String = "\w+:\/\/"
			Dim rgx As New Regex(pattern, RegexOptions.IgnoreCase)
			Return rgx.Matches(path).Count > 0
		End Function

		Public Shared Function ParentDirectoryName() As String
			'' Parent Directory of DLL base folder
			Dim localFileAsString As String = New System.Uri(System.Reflection.Assembly.GetCallingAssembly.GetName.CodeBase).LocalPath
			Dim dllFolderAsString As String = System.IO.Path.GetDirectoryName(localFileAsString)
			Return System.IO.Directory.GetParent(dllFolderAsString).FullName
		End Function

		Public Shared Sub EnsureDirectoryExists(ByVal path As String)
			If Not System.IO.Directory.Exists(path) Then
				System.IO.Directory.CreateDirectory(path)
			End If
		End Sub

		''' <summary>
		''' Attempts to cast the URL into HTTP/HTTPS.
		''' </summary>
		Public Shared Function TryCastEnsureHTTP(ByVal url As String, ByRef out As System.Uri) As Boolean
			' When the URL is not well formed, out is left as it was. When the scheme is not http
			' or https, out is reset to Nothing.
			Dim bRet = System.Uri.IsWellFormedUriString(url, UriKind.Absolute)
			If bRet Then
				out = New System.Uri(url)
				If out.Scheme <> System.Uri.UriSchemeHttp AndAlso out.Scheme <> System.Uri.UriSchemeHttps Then
					out = Nothing
					bRet = False
				End If
			End If
			Return bRet
		End Function

	End Class
End Namespace
