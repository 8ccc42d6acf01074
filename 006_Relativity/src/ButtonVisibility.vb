''' <summary>
''' Specifies which buttons are shown.
''' </summary>
Public Enum ButtonVisibility
	''' <summary>
	''' These are not bit flags: ShowDelete Or ShowLink gives 3, which is ShowUnlink.
	''' </summary>
	ShowNew = 0
	ShowDelete = 1
	ShowLink = 2
	ShowUnlink = 3
	ShowAddLink = 4
	ShowMassEdit = 5
	ShowMassReplace = 6
	ShowMassCopy = 7
	AllowRename = 8
	ShowMassTally = 9
End Enum
