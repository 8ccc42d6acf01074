' Accumulates, per key and per thread number, how many times a timed section ended and its total
' milliseconds, then writes the totals as CSV. MarkStart opens or restarts timing for a key and
' thread. MarkEnd adds the elapsed time, increments the count and restarts timing. Both report
' methods sum every thread's entries per key. When Config.LogAllEvents was off at construction,
' every method returns without doing anything.
Imports System.Collections.Concurrent
Imports System.Text

Namespace Utility
	Public Class Timekeeper
		Private _dict As New ConcurrentDictionary(Of String, ConcurrentDictionary(Of Int32, Entry))
		Private _filename As String = ""
		Private _logAllEvents As Boolean = Config.LogAllEvents

		Public Sub ClearAll()
			If (Not _logAllEvents) Then Return
			For Each tempItem As ConcurrentDictionary(Of Int32, Entry) In _dict.Values()
				tempItem.Clear()
			Next
		End Sub

		Public Sub GenerateCsvReportItemsAsRows(Optional ByVal filenameSuffix As String = "", Optional ByVal directory As String = "")
			If (Not _logAllEvents OrElse _dict Is Nothing) Then
				Exit Sub
			End If

			' The directory is joined to the name as is, so it needs its own trailing separator.
			' The name is a timestamp to the second plus the suffix, and an existing file is
			' overwritten.
			Dim s As New System.IO.StreamWriter(directory & GetFileName(filenameSuffix), False, Encoding.Default)
			s.WriteLine("""Function Name"",""Number of calls"",""Total Length (ms)""")

			Dim a() As String = New String(_dict.Keys.Count - 1) {}
			_dict.Keys.CopyTo(a, 0)
			System.Array.Sort(a)

			Dim count As Int32
			Dim length As Long

			For Each key As String In a
				Dim dict As ConcurrentDictionary(Of Integer, Entry) = _dict(key)
				count = 0
				length = 0
				For Each entry As Entry In dict.Values
					count += entry.Count
					length += entry.Length
				Next
				s.WriteLine(String.Format("""{0}"",""{1}"",""{2}""", key, count, length))
			Next
			s.Close()
		End Sub

		Public Sub GenerateCsvReportItemsAsColumns(Optional ByVal filenameSuffix As String = "", Optional ByVal directory As String = "")
			If (Not _logAllEvents OrElse _dict Is Nothing) Then
				Exit Sub
			End If

			Dim a() As String = New String(_dict.Keys.Count - 1) {}
			_dict.Keys.CopyTo(a, 0)
			System.Array.Sort(a)

			' The first call fixes the file name and writes the header. Later calls append one
			' line each to that same file and ignore any new suffix or directory.
			Dim writeHeader As Boolean = (_filename = "")
			If writeHeader Then
				_filename = directory & GetFileName(filenameSuffix)
			End If

			Dim s As New System.IO.StreamWriter(_filename, True, Encoding.Default)

			If writeHeader Then
				For Each key As String In a
					s.Write(String.Format("""{0}"",""{1}"",", key & " call count", key & " runtime"))
				Next
				s.Write(Environment.NewLine)
			End If

			Dim count As Int32
			Dim length As Long
			For Each key As String In a
				Dim dict As ConcurrentDictionary(Of Integer, Entry) = _dict(key)
				count = 0
				length = 0
				For Each entry As Entry In dict.Values()
					count += entry.Count
					length += entry.Length
				Next
				s.Write(String.Format("""{0}"",""{1}"",", count, length))
			Next

			s.Write(Environment.NewLine)
			s.Flush()
			s.Close()
		End Sub

		Private Function GetFileName(ByVal filenameSuffix As String) As String
			If (Not _logAllEvents) Then Return Nothing

			Dim builder As New StringBuilder
			builder.Append(Now.Year)
			builder.Append(Now.Month.ToString().PadLeft(2, "0"c))
			builder.Append(Now.Day.ToString().PadLeft(2, "0"c))
			builder.Append(Now.Hour.ToString().PadLeft(2, "0"c))
			builder.Append(Now.Minute.ToString().PadLeft(2, "0"c))
			builder.Append(Now.Second.ToString().PadLeft(2, "0"c))
			builder.Append(filenameSuffix)
			builder.Append(".csv")
			Return builder.ToString()
		End Function

		Public Overloads Overridable Sub MarkStart(ByVal key As String)
			MarkStart(key, 0)
		End Sub

		Public Overloads Overridable Sub MarkStart(ByVal key As String, ByVal thread As Integer)
			If (Not _logAllEvents) Then Return
			' For an existing entry only StartTime is reset and the totals are kept. A new Entry
			' takes its StartTime in its constructor.
			If (_dict.ContainsKey(key)) Then
				Dim dict As ConcurrentDictionary(Of Int32, Entry) = _dict(key)
				If (dict.ContainsKey(thread)) Then
					dict(thread).StartTime = System.DateTime.Now().Ticks
				Else
					dict(thread) = New Entry
				End If
			Else
				Dim newdict As New ConcurrentDictionary(Of Int32, Entry)
				newdict(thread) = New Entry
				_dict(key) = newdict
			End If
		End Sub

		Public Overloads Overridable Sub MarkEnd(ByVal key As String)
			MarkEnd(key, 0)
		End Sub
		Public Overloads Overridable Sub MarkEnd(ByVal key As String, ByVal thread As Integer)
			If (Not _logAllEvents) Then Return
			' MarkStart must have run for this key first, or the dictionary lookup throws
			' KeyNotFoundException. Elapsed ticks are converted to milliseconds and rounded by
			' CType, so 25,000 ticks gives 2.5 ms, stored as 2. StartTime is then reset, so
			' repeated MarkEnd calls time successive laps.
			Dim dict As ConcurrentDictionary(Of Int32, Entry) = _dict(key)
			dict(thread).Count += 1
			dict(thread).Length += CType((System.DateTime.Now().Ticks() - dict(thread).StartTime) / TimeSpan.TicksPerMillisecond, Long)
			dict(thread).StartTime = System.DateTime.Now.Ticks
		End Sub

		Public Class Entry
			Public StartTime As Long
			Public Length As Long = 0
			Public Count As Integer = 0

			Public Sub New()
				StartTime = System.DateTime.Now.Ticks
			End Sub
		End Class

	End Class
End Namespace
