#If EnumsOnly = "" Then
#End If

''' <summary>
''' Used for determining how a reflected field applies to an object type.
''' </summary>
Public Enum ParentReflectionType
	'**NOTE** Do not change this enum's value, this possible value is persisted to the database.
	Empty = -1

	''' <summary>
	''' Applies a Foreign Key relationship between the Object associated with the reflected field 
	''' and the Object type containing the reflected field.
	''' </summary>
	Parent = 1

	''' <summary>
	''' Applies a Many-To-Many relationship between the Object type associated 
	''' with the reflected field and the type containing the reflected field.
	''' </summary>
	GrandParent = 2
End Enum

#If EnumsOnly = "" Then

#End If
