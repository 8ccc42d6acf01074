#If EnumsOnly = "" Then
#End If

Public Enum RedactionFontStyle
	'*NOTE, these enum values are persisted to the database.
	Regular = 1
	''' <summary>
	''' No member is zero, so an unassigned value matches no style.
	''' </summary>
	Bold = 2
	Italic = 3
	Strikeout = 4
	Underline = 5
End Enum

#If EnumsOnly = "" Then

#End If
