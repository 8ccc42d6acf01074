#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies  what counts as the original for the purpose of export.
''' </summary>
Public Enum ProductionType
	'**NOTE** Do not change this enum's values, these values are persisted to the database.
	ImagesAndNativesBoth = 0
	ImagesOnly = 1
	NativesOnly = 2
	UseExisting = 3
	''' <summary>
	''' Stored alongside the other values, so -1 must stay fixed; it is the only negative member
	''' here.
	''' </summary>
	NotInProduction = -1
End Enum

''' <summary>
''' Specifies the status of an automatic batch.
''' </summary>
Public Enum AutoBatchStatus
	'**NOTE** Do not change this enum's values, these values are persisted to the database.
	Pending = -1
	Processing = -2
	[Error] = -3
End Enum

#If EnumsOnly = "" Then

#End If
