#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies the Relativity structure a file is attached to.
''' </summary>
Public Enum FileType
	'**NOTE** Do not change this enum's values, these values are persisted to the database.

	''' <summary>
	''' Attached to the object.
	''' </summary>
	Native = 0

	''' <summary>
	''' An image file.
	''' </summary>
	Tif = 1

	''' <summary>
	''' Extracted text from a file.
	''' </summary>
	FullText = 2

	''' <summary>
	''' An image with the file imprint data added.
	''' </summary>
	StampedTif = 3

	''' <summary>
	''' An audio transcript.
	''' </summary>
	Transcript = 4

	''' <summary>
	''' A placeholder for a native as a standin for production.
	''' </summary>
	ProductionImagePlaceholder = 5
End Enum

#If EnumsOnly = "" Then

#End If
