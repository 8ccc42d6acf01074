#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies the general type of field. 
''' </summary>
Public Enum FieldCategory
	'**NOTE** Do not change this enum's values, these values are persisted to the database.

	''' <summary>
	''' The field can hold any user-defined data.
	''' </summary>
	Generic = 0

	''' <summary>
	''' The field holds the contents of documents.
	''' </summary>
	FullText = 1

	''' <summary>
	''' The field holds the unique key for each document.
	''' </summary>
	Identifier = 2

	''' <summary>
	''' he field was created using a Reflected Field choice. These fields are created automatically.
	''' </summary>
	Reflected = 3

	''' <summary>
	''' The field contains comments for the document.
	''' </summary>
	Comments = 4

	''' <summary>
	''' The field was created with the reflected field choice but as a reflected multi Choice field.
	''' </summary>
	Relational = 5

	''' <summary>
	''' The field contains the Production ID that has been assigned to the document.
	''' </summary>
	ProductionMarker = 6

	''' <summary>
	''' The field was added using the Add or Field option in a drop down menu choice.
	''' </summary>
	AutoCreate = 7

	''' <summary>
	''' The field contains the file size of the document.
	''' </summary>
	FileSize = 8

	''' <summary>
	''' The Field contains the as displayed in the folder list.
	''' </summary>
	FolderName = 9

	''' <summary>
	''' The field contains document file extension information.
	''' </summary>
	FileInfo = 10

	''' <summary>
	''' The field contains the unique key to the object that owns the document.
	''' </summary>
	ParentArtifact = 11

	''' <summary>
	''' The field contains an Markup Set on the document.
	''' </summary>
	MarkupSetMarker = 12

	''' <summary>
	''' The field contains information used to relate multiple objects.
	''' </summary>
	GenericSystem = 13

	''' <summary>
	''' The field was created from a reflected multi field choice and contains relational data. 
	''' Renamed the enum value to remain backwards compatible.
	''' </summary>
	MultiReflected = 14

	''' <summary>
	''' The field contains a unique number used to determine all objects that share a batch relationship. 
	''' Meaning documents in the same folder anc family group will share the same batch number.
	''' </summary>
	Batch = 15
End Enum

#If EnumsOnly = "" Then

#End If
