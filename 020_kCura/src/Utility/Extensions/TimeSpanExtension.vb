' Formats a TimeSpan as words such as "1 day, 2 hours, 5 seconds", leaving out any part that is
' zero.
Imports System.Runtime.CompilerServices, System.Text

Namespace Utility.Extensions
	Public Module TimeSpanExtension
		<Extension()> _
		Public Function ToReadableString(ByVal span As TimeSpan) As String
			Dim sb As New StringBuilder
			' Parts are chosen by the absolute span but printed from the signed span. Text such as
			' "1 minute, " with no seconds part ends in a comma, which the next step trims.
			sb.AppendFormat("{0}{1}{2}{3}", If(span.Duration().Days > 0, String.Format("{0:0} day{1}, ", span.Days, If((span.Days = 1), String.Empty, "s")), String.Empty), If(span.Duration().Hours > 0, String.Format("{0:0} hour{1}, ", span.Hours, If((span.Hours = 1), String.Empty, "s")), String.Empty), If(span.Duration().Minutes > 0, String.Format("{0:0} minute{1}, ", span.Minutes, If((span.Minutes = 1), String.Empty, "s")), String.Empty), If(span.Duration().Seconds > 0, String.Format("{0:0} second{1}", span.Seconds, If((span.Seconds = 1), String.Empty, "s")), String.Empty))
			Dim result As String = sb.ToString()
			If result.EndsWith(", ") Then
				result = result.Substring(0, result.Length - 2)
			End If
			If String.IsNullOrEmpty(result) Then
				' A span shorter than one second, including zero, reads as "0 seconds".
				result = "0 seconds"
			End If
			Return result
		End Function

	End Module
End Namespace
