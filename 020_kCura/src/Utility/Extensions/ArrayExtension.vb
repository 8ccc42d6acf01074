' Sequence helpers: joining items into an English phrase, parsing delimited strings into integers
' or text, copying a slice by position, and splitting a sequence into chunks. Divide builds each
' chunk by calling GetRange with a start index and a length clipped to the items that remain.
Namespace Utility.Extensions
	Public Module ArrayExtension
		<System.Runtime.CompilerServices.Extension()> _
		Public Function ToEnglishList(Of T)(ByVal col As IEnumerable(Of T)) As String
			Dim vals As New System.Text.StringBuilder()
			If col.Count = 0 Then
				Return ""
			End If

			If col.Count = 1 Then
				Return col(0).ToString()
			End If

			If col.Count = 2 Then
				vals.Append(col(0).ToString())
				vals.Append(" and ")
				vals.Append(col(1).ToString())
				Return vals.ToString()
			End If

			' With three or more items, each item except the last two is followed by ", " and the
			' second-to-last by ", and ", so {a, b, c} gives "a, b, and c".
			For i As Integer = 0 To col.Count - 1
				vals.Append(col(i).ToString())
				If i < col.Count - 2 Then
					vals.Append(", ")
				ElseIf i = col.Count - 2 Then
					vals.Append(", and ")
				End If
			Next
			Return vals.ToString()
		End Function
		<System.Runtime.CompilerServices.Extension()> _
		Public Function FromDelimitedList(ByVal s As String, ByVal seperator As String) As IEnumerable(Of Integer)
			' Empty pieces are dropped, so "1,,2" split on "," yields 1 and 2. A piece that is not
			' a number makes CType throw once the sequence is enumerated.
			Return s.Split(New String() {seperator}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) CType(c, Integer))
		End Function
		<System.Runtime.CompilerServices.Extension()> _
		Public Function FromDelimitedListAsText(ByVal s As String, ByVal seperator As String) As IEnumerable(Of String)
			Return s.Split(New String() {seperator}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c)
		End Function
		<System.Runtime.CompilerServices.Extension()> _
		Public Function GetRange(Of T)(ByVal array As IEnumerable(Of T), ByVal beginIndex As Integer, ByVal length As Integer) As IEnumerable(Of T)
			' The result array holds exactly length items, so input positions beginIndex through
			' beginIndex + length - 1 must all exist.
			Dim returnVal(length - 1) As T
			For i As Integer = beginIndex To beginIndex + length - 1
				returnVal(i - beginIndex) = array(i)
			Next
			Return returnVal
		End Function
		<System.Runtime.CompilerServices.Extension()> _
		Public Function Divide(Of T)(ByVal array As IEnumerable(Of T), ByVal chunkSize As Integer) As IEnumerable(Of IEnumerable(Of T))
			Dim chunks As New List(Of IEnumerable(Of T))
			' A chunk size of zero or less returns the whole input as a single chunk.
			If chunkSize <= 0 Then
				chunks.Add(array)
				Return chunks
			End If
			' With 5 items and chunkSize 2, i takes 0, 2 and 4, and the chunk lengths are 2, 2 and
			' Min(2, 1) = 1.
			For i As Integer = 0 To array.Count - 1 Step chunkSize
				chunks.Add(GetRange(array, i, Math.Min(chunkSize, array.Count - i)))
			Next
			Return chunks
		End Function
	End Module
End Namespace
