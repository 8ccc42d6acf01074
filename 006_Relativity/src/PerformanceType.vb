''' <summary>
''' Enumerates performance measurement kinds; value 1 is left unassigned here.
''' </summary>
Public Enum PerformanceType
	PageLoad = 0
	Upload = 2
End Enum
