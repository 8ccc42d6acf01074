' Distinguishes pivot fields that are pivoted on from those grouped by.
Namespace Pivot

	Public Enum PivotFieldType
		PivotOn = 0
		GroupBy = 1
	End Enum

End Namespace
