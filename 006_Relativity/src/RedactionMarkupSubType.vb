#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies the type of redaction or annotation.
''' </summary>
Public Enum RedactionMarkupSubType
	'*NOTE, these enum values are persisted to the database.
	'Redaction values
	Black = 1

	'Annotation and redaction values
	Yellow = 2
	Text = 3

	'Annotation only values
	Cross = 4
	''' <summary>
	''' Annotation-only like Cross; values keep counting on from 4 through 11.
	''' </summary>
	White = 5
	Inverse = 6
	Green = 7
	Blue = 8
	Orange = 9
	Pink = 10
	Purple = 11
End Enum
#If EnumsOnly = "" Then

#End If
