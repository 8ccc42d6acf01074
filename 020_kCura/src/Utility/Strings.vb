' Static string helpers for escaping and splitting delimited-file cells, hex text from hash bytes,
' display formatting of time spans and error messages, truncation and chunking, and invariant
' case-insensitive comparison. ToCsvCellContents builds on ToDelimitedFileCellContents,
' SplitCsvString passes each field through TrimIfQuoted, and Split is SplitWithMessage with an
' empty message. Unless a method tests for it, a Nothing input throws.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Utility
	Public Class Strings
		''' <summary>
		''' CRLF is replaced before CR and LF so that a pair becomes one proxy rather than two. The
		''' bound is doubled last, so a proxy containing the bound gets doubled too, and the result
		''' is not wrapped in the bound.
		''' </summary>
		Public Shared Function ToDelimitedFileCellContents(ByVal input As String, ByVal bound As String, ByVal newLineProxy As String) As String
			Return input.Replace(vbCrLf, newLineProxy).Replace(vbCr, newLineProxy).Replace(vbLf, newLineProxy).Replace(bound, bound + bound)
		End Function

		Public Shared Function GetHashStringFromHashBytes(inputBytes As Byte()) As String
			Return BitConverter.ToString(inputBytes).Replace("-", "").ToUpper(CultureInfo.CurrentUICulture)
		End Function

		Public Shared Function ReplaceMultipleSpacesWithNBSPs(input As String) As String
			If input IsNot Nothing Then
				' Pairs are replaced left to right, so four spaces give " &nbsp; &nbsp;" and three
				' give " &nbsp; ".
				input = input.Replace("  ", " &nbsp;")
			End If
			Return input
		End Function

		Public Shared Function ToCsvCellContents(ByVal input As String) As String
			Return kCura.Utility.Strings.ToDelimitedFileCellContents(input, """", vbLf)
		End Function

		Public Shared Function TrimAndReduceSpaces(input As String) As String
			' Only space characters count, so tabs are kept. Runs of two or more spaces collapse
			' to one, and "  a   b " gives "a b".
			Return System.Text.RegularExpressions.Regex.Replace(input.Trim, "([ ]{2,})", " ")
		End Function

		Public Shared Function TrimIfQuoted(input As String) As String
			' One quote comes off each end and doubled quotes inside are left alone. A lone quote
			' is returned unchanged, and two quote characters alone give an empty string.
			If (Not String.IsNullOrEmpty(input)) AndAlso input.Length >= 2 AndAlso input.First() = """" AndAlso input.Last() = """" Then
				Return input.Substring(1, input.Length - 2)
			Else
				Return input
			End If
		End Function

		Public Shared Function InsertSpaces(s As String) As String
			' A space goes before each A–Z letter, and Trim removes the one added before a leading
			' capital. "FileName" gives "File Name" and "ID" gives "I D".
			Return Regex.Replace(s, "[A-Z]", " $0").Trim()
		End Function

		Public Shared Function Map(ar As String(), func As Func(Of String, String)) As String()
			Return kCura.Utility.Extensions.CollectionExtension.MapOver(func, ar).ToArray()
		End Function

		Public Shared Function ParseErrorMessageForDisplay(ByVal errorMessage As String) As Tuple(Of String, String)
			Return kCura.Utility.Strings.ParseErrorMessageForDisplay(errorMessage, True)
		End Function

		Public Shared Function ParseErrorMessageForDisplay(ByVal errorMessage As String, ByVal replaceNewlines As Boolean) As Tuple(Of String, String)
			' Item1 is the text before the first character with code 11, and Item2 is everything
			' after it, further markers included. With no marker the split yields one element and
			' reading parts(1) throws IndexOutOfRangeException. Only CRLF pairs become <br/>.
			Dim messageMarkerChar As Char = ChrW(11)
			Dim parts As String() = errorMessage.Split(New Char() {messageMarkerChar}, 2)
			If replaceNewlines Then
				Return New Tuple(Of String, String)(parts(0), parts(1).Replace(vbCrLf, "<br/>"))
			End If
			Return New Tuple(Of String, String)(parts(0), parts(1))
		End Function

		Public Shared Function AddSpacesToString(ByVal str As String, ByVal interval As Integer) As String
			Dim len As Integer = str.Length
			If (str.Length < interval) Then
				Return str
			Else
				' Trace with "abcdefgh" and interval 3: a newline goes in at 3 and len grows to
				' 10. Then i moves to 8 and a second newline goes in there, leaving abc, def and
				' gh on separate lines. A string exactly interval long is returned unchanged.
				Dim i As Integer = interval
				While (i < len)
					'I need to add two to the next iteration of i because I am adding in two things (newline char and next number)
					str = str.Insert(i, Environment.NewLine)
					i += interval + 2
					len += 2
				End While
			End If
			Return str
		End Function

		''' <summary>
		''' Use this method when trying to decide if two strings are equal.
		''' </summary>
		Public Shared Function IntelligentEquals(ByVal str1 As String, ByVal str2 As String) As Boolean
			Return IntelligentEquals(str1, str2, StringComparison.InvariantCultureIgnoreCase)
		End Function

		Public Shared Function IntelligentEquals(ByVal str1 As String, ByVal str2 As String, ByVal culture As StringComparison) As Boolean
			Return String.Equals(str1, str2, culture)
		End Function


		Public Shared Function TruncateWithSuffix(ByVal input As String, ByVal length As Integer, ByVal suffix As String) As String
			Dim suffixLen As Integer = If(suffix Is Nothing, 0, suffix.Length)
			' Arguments are checked before input, so a bad length or suffix throws even when input
			' is Nothing.
			If length <= 0 Then
				Throw New ArgumentException("Length must be > 0")
			ElseIf suffixLen >= length Then
				Throw New ArgumentException("The suffix supplied is too long for the given length")
			ElseIf input Is Nothing Then
				Return Nothing
			ElseIf input.Length > length Then
				' The kept prefix leaves room for the suffix, so the result is exactly length
				' long: "abcdefghij" with 6 and "..." gives "abc...".
				Return input.Remove(length - suffixLen) + suffix
			Else
				Return input
			End If
		End Function

		Public Shared Function SplitCsvString(ByVal input As String) As String()
			If Not String.IsNullOrEmpty(input) Then
				' A comma splits only when an even number of quotes follows it, that is, when it
				' lies outside any quoted field. a,"b,c",d gives a, b,c and d once outer quotes
				' are stripped and doubled quotes undone. A quoted field with a leading space
				' keeps its quotes.
				Dim pattern As String = ",(?=(?:[^""]*""[^""]*"")*(?![^""]*""))"
				Dim Results As String() = Regex.Split(input, pattern)

				For i As Integer = 0 To Results.Length - 1
					If Not String.IsNullOrEmpty(Results(i)) Then
						Results(i) = Strings.TrimIfQuoted(Results(i)).Replace("""""", """")
					End If
				Next
				Return Results
			Else
				Return New String() {}
			End If
		End Function

		''' <summary>
		''' Seconds are ignored and only positive parts appear, so a span under a minute or a
		''' negative span gives "". Each part starts with a space, so one day and two hours gives "
		''' 1 day and 2 hours", and three parts leave a double space after each comma.
		''' </summary>
		Public Shared Function FormatedTimeSpan(ByVal timespan As TimeSpan) As String
			Dim Segments As New List(Of String)
			If timespan.Days > 0 Then
				If timespan.Days > 1 Then
					Segments.Add(String.Format(" {0} days", timespan.Days))
				Else
					Segments.Add(String.Format(" {0} day", timespan.Days))
				End If
			End If
			If timespan.Hours > 0 Then
				If timespan.Hours > 1 Then
					Segments.Add(String.Format(" {0} hours", timespan.Hours))
				Else
					Segments.Add(String.Format(" {0} hour", timespan.Hours))
				End If
			End If
			If timespan.Minutes > 0 Then
				If timespan.Minutes > 1 Then
					Segments.Add(String.Format(" {0} minutes", timespan.Minutes))
				Else
					Segments.Add(String.Format(" {0} minute", timespan.Minutes))
				End If
			End If
			Select Case Segments.Count
				Case 0
					Return ""
				Case 1
					Return Segments(0)
				Case 2
					Return Segments(0) & " and " & Segments(1)
				Case 3
					Return String.Concat(Segments(0), ", ", Segments(1), ", and ", Segments(2))
				Case Else
					Return ""
			End Select
		End Function

		Public Shared Function BuildBulletedList(Of T)(objs As List(Of T)) As String
			Dim report As String = String.Empty
			report += "<ul>"
			For Each o In objs
				report += "<li>" + o.ToString() + "</li>"
			Next

			report += "</ul>"
			Return report
		End Function

		Public Shared Function LikeOperator(ByVal first As String, ByVal second As String) As Boolean
			Return first Like second
		End Function

		Public Shared Function EnsureStringEndsWithSingleBackslash(ByVal s As String) As String

			Dim result As String = s

			If Not String.IsNullOrEmpty(s) Then
				result = s.TrimEnd("\"c) & "\"
			End If
			Return result

		End Function

		Public Shared Function Split(ByVal str As String, ByVal length As Integer) As IEnumerable(Of String)
			Return SplitWithMessage(str, length, String.Empty)
		End Function

		Public Shared Function SplitWithMessage(ByVal str As String, ByVal length As Integer, ByVal message As String) As IEnumerable(Of String)
			Dim returnItems As New List(Of String)
			If length <= 0 Then
				Throw New ArgumentException("Your split length must be larger than zero")
			End If
			' Every chunk but the last is length minus the message length in characters, plus the
			' message, so exactly length long. With 10 characters, length 4 and a one-character
			' message, chunks of 3 start at 0 and 3. The remaining 4 characters fit and are added
			' without the message.
			Dim adjustedLength = length - message.Length
			If adjustedLength <= 0 Then
				Throw New ArgumentException("Your split length must be longer than the message length")
			End If
			Dim current As Int32 = str.Length
			Dim counter As Int32 = 0
			While current > length
				returnItems.Add(str.Substring(counter, adjustedLength) & message)
				current -= adjustedLength
				counter += adjustedLength
			End While
			returnItems.Add(str.Substring(counter))
			Return returnItems
		End Function

		Public Class InvariantStringComparer
			Implements IEqualityComparer(Of String)

			Public Overloads Function Equals(ByVal x As String, ByVal y As String) As Boolean Implements IEqualityComparer(Of String).Equals
				Return String.Equals(x, y, StringComparison.InvariantCultureIgnoreCase)
			End Function

			Public Overloads Function GetHashCode(ByVal obj As String) As Integer Implements IEqualityComparer(Of String).GetHashCode
				Return StringComparer.InvariantCultureIgnoreCase.GetHashCode(obj)
			End Function

		End Class

	End Class
End Namespace
