' Parses one URL on demand and exposes its path and query-string values, including integer and
' Boolean lookups. The Uri and the query collection are cached lazily, and setting Url clears both
' caches so that the next read parses again.
Imports System.Collections.Specialized
Imports System.Web

Namespace Utility
	Public Class UrlParser
		Public Shared ReadOnly Property ExternalHrefEncryptionKey As String
			Get
				Return "<EXTERNAL_HREF_ENCRYPTION_KEY>"
			End Get
		End Property

		Public Shared Function IsEditPage(ByVal pageUrl As String) As Boolean
			' Markers are checked in plain or percent-encoded form, and only the two "%23" markers
			' ignore case.
			Return pageUrl.IndexOf("Edit.aspx") > -1 _
				OrElse pageUrl.IndexOf("EditField.aspx") > -1 _
				OrElse pageUrl.IndexOf("%2fmvc%2ffield%2f") > -1 _
				OrElse pageUrl.IndexOf("%23edit%2f", StringComparison.InvariantCultureIgnoreCase) > -1 _
				OrElse pageUrl.IndexOf("%23add%2f", StringComparison.InvariantCultureIgnoreCase) > -1
		End Function

		Private _uri As System.Uri
		Private _url As String
		Private _queryStringParams As NameValueCollection

		Private ReadOnly Property Uri As System.Uri
			Get
				If _uri Is Nothing Then
					Dim parsedUri As System.Uri = New System.Uri(Url, UriKind.RelativeOrAbsolute)
					If Not parsedUri.IsAbsoluteUri Then
						parsedUri = New System.Uri("http://localhost" & Url)
					End If
					_uri = parsedUri
				End If
				Return _uri
			End Get
		End Property

		Public ReadOnly Property UrlQueryParameters As NameValueCollection
			Get
				If _queryStringParams Is Nothing Then
					_queryStringParams = HttpUtility.ParseQueryString(Uri.Query)

				End If
				Return _queryStringParams
			End Get
		End Property

		Public ReadOnly Property LocalUriPath As String
			Get
				Return Uri.LocalPath
			End Get
		End Property

		Public ReadOnly Property ArtifactID As Integer
			Get
				' A missing parameter converts to 0 through CInt, and a non-numeric value throws.
				Return CInt(UrlQueryParameters("ArtifactID"))
			End Get
		End Property

		Public ReadOnly Property ArtifactTypeID As Integer
			Get
				Return CInt(UrlQueryParameters("ArtifactTypeID"))
			End Get
		End Property

		Public ReadOnly Property AppID As Integer
			Get
				Return CInt(UrlQueryParameters("AppID"))
			End Get
		End Property

		Public ReadOnly Property IsVirtualArtifact As Boolean
			Get
				Return GetBooleanValueFromQueryStringByID("VirtualArtifact")
			End Get
		End Property

		Public Property Url As String
			Get
				Return _url
			End Get
			Set(ByVal value As String)
				_url = value
				_uri = Nothing
				_queryStringParams = Nothing
			End Set
		End Property

		Public Sub New(ByVal url As String)
			Me.Url = url
		End Sub

		Public Function GetValueFromQueryStringByID(ByVal identifier As String) As String
			Dim retval As String = String.Empty
			Dim qs As NameValueCollection = UrlQueryParameters
			' AllKeys.Contains matches the key case-sensitively, so "artifactid" is not found when
			' the URL has "ArtifactID".
			If qs.AllKeys.Contains(identifier) Then
				retval = qs(identifier)
			End If
			Return retval
		End Function

		Public Function GetBooleanValueFromQueryStringByID(ByVal identifier As String) As Boolean
			Dim value As String = GetValueFromQueryStringByID(identifier)
			Dim isBool As Boolean
			' Only "true" or "false" in any case parse, and anything else, including a missing
			' key, gives False.
			Boolean.TryParse(value, isBool)
			Return isBool
		End Function
	End Class
End Namespace
