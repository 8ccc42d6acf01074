Imports System.IO
Imports System.Text

Namespace Utility
	''' <summary>
	''' Reads delimited records from Reader: fields split on the delimiter, records ended by the
	''' newline, and a field opened with the bound may hold both, with a doubled bound standing for
	''' one. With doRetryLogic, a read that fails with an IOException is tried again
	''' Config.IOErrorNumberOfRetries times, Config.IOErrorWaitTimeInSeconds apart.
	''' </summary>
	Public MustInherit Class DelimitedFileImporter

		Private ReadOnly _delimiter As Char
		Private ReadOnly _bound As Char
		Private ReadOnly _newline As Char
		Private ReadOnly _doRetryLogic As Boolean

		Protected Sub New(ByVal delimiter As String, ByVal bound As String, ByVal newline As String, ByVal doRetryLogic As Boolean)
			_delimiter = delimiter.Chars(0)
			_bound = bound.Chars(0)
			_newline = newline.Chars(0)
			_doRetryLogic = doRetryLogic
		End Sub

		Public Property Reader As TextReader

		Public MustOverride Function ReadFile(ByVal path As String) As Object

		Public Function Peek() As Integer
			Return Reader.Peek()
		End Function

		''' <summary>
		''' The fields of the next record. A carriage return before the newline is dropped.
		''' </summary>
		Protected Function GetLine() As String()
			Dim fields As New List(Of String)
			Dim field As New StringBuilder
			Dim inBound As Boolean = False
			Do
				Dim c As Integer = ReadChar()
				If c = -1 Then Exit Do
				Dim ch As Char = ChrW(c)
				If inBound Then
					If ch <> _bound Then
						field.Append(ch)
					ElseIf Reader.Peek() = AscW(_bound) Then
						field.Append(ChrW(ReadChar()))
					Else
						inBound = False
					End If
				ElseIf ch = _bound AndAlso field.Length = 0 Then
					inBound = True
				ElseIf ch = _delimiter Then
					fields.Add(field.ToString())
					field.Clear()
				ElseIf ch = _newline Then
					Exit Do
				Else
					field.Append(ch)
				End If
			Loop
			If field.Length > 0 AndAlso field.Chars(field.Length - 1) = vbCr AndAlso Not inBound Then field.Length -= 1
			fields.Add(field.ToString())
			Return fields.ToArray()
		End Function

		Private Function ReadChar() As Integer
			Dim tries As Integer = 0
			Do
				Try
					Return Reader.Read()
				Catch ex As IOException When _doRetryLogic AndAlso tries < Config.IOErrorNumberOfRetries
					tries += 1
					Threading.Thread.Sleep(Config.IOErrorWaitTimeInSeconds * 1000)
				End Try
			Loop
		End Function

	End Class
End Namespace
