''' <summary>
''' Where a view column's value is read from. Written for the build: SearchRankViewFieldInfo
''' names MainTable, the only source the files use.
''' </summary>
Public Enum ColumnSourceType
	MainTable
End Enum
