''' <summary>
''' Converts a FileType member name to its value; unknown names throw.
''' </summary>
Public Class FileTypeHelper
	Public Shared Function Parse(ByVal s As String) As Relativity.FileType
		Return DirectCast([Enum].Parse(GetType(Relativity.FileType), s), FileType)
	End Function

End Class
