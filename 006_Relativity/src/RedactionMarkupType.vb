#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies redaction or annotation. This is used when querying markups and I use it when I create a new one.
''' </summary>
Public Enum RedactionMarkupType
	'**NOTE** Do not change this enum's values, these values are persisted to the database.
	Redaction = 1
	''' <summary>
	''' No member is zero, so an unassigned value matches neither kind.
	''' </summary>
	Annotation = 2
End Enum

#If EnumsOnly = "" Then

#End If
