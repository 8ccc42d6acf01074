''' <summary>
''' Defines group kinds plus display names indexed by type value, with Personal blank.
''' </summary>
Public Class GroupType
	Public Enum Type
		SystemAdmin = 1
		SystemGroup = 2
		Personal = 3
		Everyone = 4
		WorkspaceAdmin = 6
	End Enum

	Public Shared Function GetValues() As String()
		Return {String.Empty, "System Admin", "System Group", String.Empty, "Everyone"}
	End Function
End Class
