' Overloads that turn sequences and ArrayLists into delimited strings. Every path ends in the
' ToDelimitedString overload that takes an item stringifier. ToCsv fixes the delimiter to a comma,
' the format-based overloads wrap each item's ToString in String.Format, and the ArrayList
' overloads first convert the list to an Object array.
Namespace Utility.Extensions
	Public Module Enumerable
		<System.Runtime.CompilerServices.Extension>
		Public Function ToCsv(Of T)(ByVal input As IEnumerable(Of T)) As String
			Return input.ToCsv(Function(x) x.ToString())
		End Function
		<System.Runtime.CompilerServices.Extension>
		Public Function ToCsv(Of T)(ByVal input As IEnumerable(Of T), ByVal itemStringifier As Func(Of T, String)) As String
			Return input.ToDelimitedString(",", itemStringifier)
		End Function
		<System.Runtime.CompilerServices.Extension>
		Public Function ToCsv(Of T)(ByVal input As IEnumerable(Of T), ByVal format As String) As String
			' The format receives the item's text as {0}, so the format "'{0}'" applied to 1 and 2
			' gives "'1','2'".
			Return input.ToCsv(Function(x) String.Format(format, x.ToString()))
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function ToDelimitedString(Of T)(ByVal input As IEnumerable(Of T), ByVal delimiter As String, ByVal itemStringifier As Func(Of T, String)) As String
			' Null input gives Nothing and an empty sequence gives an empty string, so callers can
			' tell the two cases apart.
			If input Is Nothing Then
				Return Nothing
			ElseIf input.Count = 0 Then
				Return String.Empty
			End If
			Return String.Join(delimiter, input.Select(itemStringifier))
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function ToDelimitedString(Of T)(ByVal input As IEnumerable(Of T), Optional ByVal delimiter As String = ",", Optional ByVal bound As String = "", Optional ByVal cellFormat As String = "{0}") As String
			' bound is placed on both sides of cellFormat, so bound "'" with the default "{0}"
			' writes the item 7 as '7'.
			Return input.ToDelimitedString(delimiter, Function(x) String.Format(bound & cellFormat & bound, x.ToString()))
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function IsNullOrEmpty(Of T)(ByVal input As IEnumerable(Of T)) As Boolean
			Return input Is Nothing OrElse Not input.Any()
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function ToArrayList(Of T)(ByVal input As IEnumerable(Of T)) As ArrayList
			If input Is Nothing Then
				Return Nothing
			End If
			Return New ArrayList(input.ToArray())
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function ToCsv(ByVal arrayList As ArrayList, Optional ByVal format As String = "{0}") As String
			' The default format "{0}" leaves each item's text unchanged.
			Return arrayList.ToArray().ToCsv(format)
		End Function

		<System.Runtime.CompilerServices.Extension>
		Public Function ToDelimitedString(ByVal arrayList As ArrayList, Optional ByVal delimiter As String = ",", Optional ByVal bound As String = "", Optional ByVal cellFormat As String = "{0}") As String
			Return arrayList.ToArray().ToDelimitedString(delimiter, bound, cellFormat)
		End Function
	End Module
End Namespace
