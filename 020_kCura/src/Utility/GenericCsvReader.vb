' Reads comma-delimited text with double-quote qualifiers and LF record ends, opening a stream
' reader that the inherited delimited parser consumes record by record.
Imports System.IO
Imports System.Text

Namespace Utility
	Public Class GenericCsvReader
		Inherits DelimitedFileImporter

		Private _encoding As System.Text.Encoding

		Public Sub New(ByVal path As String, ByVal encoding As System.Text.Encoding, doRetryLogic As Boolean)
			MyBase.New(",", Chr(34), vbLf, doRetryLogic)
			_encoding = encoding
			Me.Reader = New StreamReader(path, encoding)
		End Sub

		Public Sub New(ByVal path As String, doRetryLogic As Boolean)
			' Uses the system's default ANSI code page.
			Me.New(path, System.Text.Encoding.Default, doRetryLogic)
		End Sub

		Public Function ReadLine() As String()
			' At end of stream this returns Nothing instead of parsing, so callers loop until
			' Nothing comes back.
			If Reader.Peek = -1 Then Return Nothing
			Return GetLine()
		End Function

		Public Shadows Function Peek() As Integer
			Return MyBase.Peek
		End Function

		Public ReadOnly Property Eof As Boolean
			Get
				Return (Reader.Peek = -1)
			End Get
		End Property

		Public Overrides Function ReadFile(ByVal path As String) As Object
			Throw New Exception("This function is deprecated")
		End Function
	End Class
End Namespace
