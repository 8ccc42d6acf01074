' Static helpers that read one named column from every row of a DataViewBase, in view order, and
' return the values as an ArrayList, a List(Of Int32), a typed array or one comma-joined string.
' Each method walks the view on its own and keeps no state.
Namespace Data
	
	Public Class DataViewBaseHelper
		
		Public Shared Function DataViewBaseToArrayList(ByVal dataViewBase As DataViewBase, ByVal fieldName As String) As ArrayList
			Dim returnArrayLis As New ArrayList
			For Each row As DataRowView In dataViewBase
				returnArrayLis.Add(row.Item(fieldName))
			Next
			Return returnArrayLis
		End Function

		Public Shared Function DataViewBaseToInt32List(ByVal dataViewBase As DataViewBase, ByVal fieldName As String) As List(Of Int32)
			Dim returnList As New List(Of Int32)
			For Each row As DataRowView In dataViewBase
				' The Object value is converted to Int32 implicitly, so a DBNull or non-numeric
				' value throws at runtime.
				returnList.Add(row.Item(fieldName))
			Next
			Return returnList
		End Function

		Public Shared Function DataViewBaseToInt32Array(ByVal dataViewBase As DataViewBase, ByVal fieldName As String) As Int32()
			' An empty view gives a zero-length array, not Nothing.
			If dataViewBase.Count = 0 Then Return New Int32() {}

			' The upper bound is Count - 1, so the array has exactly one slot per row; for
			' example, 3 rows give indices 0 to 2.
			Dim returnArray(dataViewBase.Count - 1) As Int32
			For i As Int32 = 0 To dataViewBase.Count - 1
				returnArray(i) = dataViewBase(i).Item(fieldName)
			Next
			Return returnArray
		End Function

		Public Shared Function DataViewBaseToStringArray(ByVal dataViewBase As DataViewBase, ByVal fieldName As String) As String()
			If dataViewBase.Count = 0 Then Return New String() {}

			Dim returnArray(dataViewBase.Count - 1) As String
			For i As Int32 = 0 To dataViewBase.Count - 1
				' DBNull.ToString returns an empty string, so null cells become "" instead of
				' throwing.
				returnArray(i) = dataViewBase(i).Item(fieldName).ToString()
			Next
			Return returnArray
		End Function

		Public Shared Function DataViewBaseToArrayCSV(ByVal dataViewBase As DataViewBase, ByVal fieldName As String) As String
			Dim arrayList As New ArrayList
			Dim returnString As New Text.StringBuilder
			For i As Int32 = 0 To dataViewBase.Count - 1
				returnString.Append(CStr(dataViewBase(i).Item(fieldName)))
				' The comma goes only between values, so rows 3, 7 and 9 give "3,7,9" and an empty
				' view gives "".
				If i <> dataViewBase.Count - 1 Then returnString.Append(",")
			Next
			Return returnString.ToString
		End Function
	End Class

End Namespace
