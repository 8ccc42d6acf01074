#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies whether images have been processed from the document. Used when querying documents in the  CaseClient.ReadAll([parameteres]) method.
''' </summary>
Public Enum HasImages
	'**NOTE** Do not change this enum's values, these values are persisted to the database.
	No = 0
	''' <summary>
	''' No is zero, so an unassigned value reads as No, not Pending.
	''' </summary>
	Yes = 1
	Pending = 2
	[Error] = 3
End Enum

#If EnumsOnly = "" Then

#End If
