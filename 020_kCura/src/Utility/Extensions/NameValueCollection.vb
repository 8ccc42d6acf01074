' NameValueCollection extensions for keeping only named keys, writing the collection as a query
' string, and parsing a query string or a full URL into an existing collection.
Imports System.Linq.Expressions, System.Runtime.CompilerServices

Namespace Utility.Extensions
	Public Module NameValueCollection

		<Extension()> _
		Public Function FilterByName(ByVal collection As System.Collections.Specialized.NameValueCollection, ByVal parameterNames As IEnumerable(Of String)) As System.Collections.Specialized.NameValueCollection
			' The work is done on a copy, so the caller's collection is left unchanged; keys not
			' listed in parameterNames are removed from the copy.
			Dim filtered = New System.Collections.Specialized.NameValueCollection(collection)
			Dim removed = collection.AllKeys.Except(parameterNames)
			For Each k In removed
				filtered.Remove(k)
			Next
			Return filtered
		End Function

		<Extension()> _
		Public Function ToQueryString(ByVal collection As System.Collections.Specialized.NameValueCollection) As String
			Dim result As New System.Text.StringBuilder()
			For i As Int32 = 0 To collection.Count - 1
				If i > 0 Then
					result.Append("&")
				End If

				' Values are URL-encoded, with two exceptions that are written raw: an ArtifactID
				' key whose value is the literal "<ArtifactID>", and any value that both starts
				' and ends with "###".
				If (String.Equals(collection.Keys(i), "ArtifactID", StringComparison.CurrentCultureIgnoreCase) AndAlso collection(i).Equals("<ArtifactID>", StringComparison.CurrentCultureIgnoreCase)) OrElse
					(collection(i).StartsWith("###", StringComparison.CurrentCultureIgnoreCase) AndAlso collection(i).EndsWith("###", StringComparison.CurrentCultureIgnoreCase)) Then
					result.AppendFormat("{0}={1}", collection.Keys(i), collection(i))
				Else
					result.AppendFormat("{0}={1}", collection.Keys(i), System.Web.HttpUtility.UrlEncode(collection(i)))
				End If
			Next
			Return result.ToString()
		End Function

		<Extension()> _
		Public Sub AddFromQueryString(ByVal collection As System.Collections.Specialized.NameValueCollection, ByVal queryString As String)
			Dim scrubbedQueryString As String = queryString

			' queryString might potentially be the full URL
			If queryString.Contains("?") Then
				' Only the text after the first "?" is kept, so "page.aspx?a=1&b=2" becomes
				' "a=1&b=2"; any later "?" characters stay in the query.
				scrubbedQueryString = queryString.Split(New Char() {"?"c}, 2)(1)
			End If

			collection.Add(System.Web.HttpUtility.ParseQueryString(scrubbedQueryString))
		End Sub
	End Module
End Namespace
