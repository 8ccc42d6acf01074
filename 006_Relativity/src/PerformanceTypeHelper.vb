''' <summary>
''' Parses a PerformanceType member name with Enum.Parse; an unknown name throws.
''' </summary>
Public Class PerformanceTypeHelper
	Public Shared Function Parse(ByVal s As String) As PerformanceType
		Return [Enum].Parse(GetType(PerformanceType), s)
	End Function
End Class
