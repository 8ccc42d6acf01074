''' <summary>
''' Converts overwrite-mode names to ImportOverwriteType values and returns all the enum's member
''' names.
''' </summary>
Public Class ImportOverwriteTypeHelper
	Public Shared Function Parse(ByVal s As String) As Relativity.ImportOverwriteType
		Return CType([Enum].Parse(GetType(Relativity.ImportOverwriteType), s), ImportOverwriteType)
	End Function

	Public Shared Function GetNames() As String()
		Return System.Enum.GetNames(GetType(ImportOverwriteType))
	End Function

End Class
