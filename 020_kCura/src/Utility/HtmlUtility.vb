' Converts text into HTML-safe forms: encoded multi-line markup with br breaks between lines, and
' control IDs.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

Namespace Utility
	''' <summary>
	''' Internal HTML utilities. Please consult the publicly distributed HTML utilites in the DLL or WebComponents.
	''' </summary>
	Public Class HtmlUtility
		Private Shared ReadOnly _CONTROL_ID_REGEX As Regex = New Regex("\W|_", RegexOptions.Compiled)
		Public Shared Function HtmlEncodeMultiLineText(ByVal text As String) As String
			Dim lines() As String = text.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
			Dim sb As New StringBuilder
			For Each line As String In lines
				' This skips the break before the first line, but an empty first line also leaves
				' length zero, so a leading newline followed by "b" gives just "b".
				If sb.Length <> 0 Then
					sb.AppendLine("<br/>")
				End If
				sb.Append(HttpUtility.HtmlEncode(line))
			Next
			Return sb.ToString
		End Function

		Public Shared Function EncodeControlID(ByVal text As String) As String
			Dim returnValue As String = Nothing
			If (text IsNot Nothing) Then
				' Every non-word character and underscore becomes an underscore, so "a-b c"
				' becomes "a_b_c".
				returnValue = _CONTROL_ID_REGEX.Replace(text, "_")
			End If

			Return returnValue
		End Function
	End Class
End Namespace
