#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies the border style for a redaction on an image.
''' </summary>
Public Enum RedactionBorderStyle
	'*NOTE, these enum values are persisted to the database.
	None = 1
	''' <summary>
	''' No member is zero, so an unassigned value matches no style.
	''' </summary>
	Solid = 2
	Dash = 3
	Dot = 4
	DashDot = 5
	DashDotDot = 6
End Enum

#If EnumsOnly = "" Then

#End If
