''' <summary>
''' Specifies the Audit levels used by import.
''' </summary>
Public Enum ImportAuditLevel

	''' <summary>
	''' All standard audit actions are saved to the database with John Doe set as the user who completed the action.
	''' </summary>
	FullAudit = 0

	''' <summary>
	''' All standard audit actions are saved to the database with John Doe set as the user who completed the action 
	''' and removes historical timestamps.
	''' </summary>
	NoSnapshot = 1

	''' <summary>
	''' Audit details are not saved to the database.
	''' </summary>
	NoAudit = 2

End Enum


''' <summary>
''' Specifies how incoming data is combined with the current data.
''' </summary>
Public Enum ImportOverwriteType

	''' <summary>
	''' Import will not update existing records when a match is found, but will add new records that have not been stored in the workspace.
	''' </summary>
	Append = 0

	''' <summary>
	'''Import will update existing records with the incoming data when a match is found,and will not import any records that are not already stored in the workspace.
	''' </summary>
	Overlay = 1


	''' <summary>
	''' Import will update existing records with the incoming data when a match is found and will add new records that are not already stored in the workspace.
	''' </summary>
	AppendOverlay = 2
End Enum
