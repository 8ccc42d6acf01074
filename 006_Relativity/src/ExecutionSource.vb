#If EnumsOnly = "" Then
#End If

''' <summary>
''' Specifies the primary UI used to perform an operations.
''' </summary>
Public Enum ExecutionSource

	''' <summary>
	''' Unknown is zero, so an unassigned ExecutionSource reads as Unknown.
	''' </summary>
	Unknown = 0
	Rdc = 1
	ImportAPI = 2
	RIP = 3
	Processing = 4
End Enum

#If EnumsOnly = "" Then

#End If
