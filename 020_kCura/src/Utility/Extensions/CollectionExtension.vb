' Helpers for ordering a sequence by a property named at run time, putting one item in front of a
' list, mapping a function over a sequence, and testing whether a value is among the arguments
' given.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices

Namespace Utility.Extensions
	Public Module CollectionExtension

		<System.Runtime.CompilerServices.Extension()> _
		Public Function OrderByProperty(Of T)(ByVal list As IEnumerable(Of T), ByVal sortExpression As String) As IEnumerable(Of T)
			sortExpression = If(sortExpression, "")

			Dim ret As IEnumerable(Of T)
			' The expression is a property name, optionally followed by a space and a direction
			' word. Any direction containing "esc", such as "desc" or "DESC", sorts descending,
			' and anything else sorts ascending.
			Dim exps() As String = sortExpression.Split(" "c)
			Dim isDescending As Boolean = False
			Dim prop = ""
			If exps.Length > 0 AndAlso Not exps(0) = "" Then
				prop = exps(0)
				If exps.Length > 1 Then
					isDescending = exps(1).ToLower().Contains("esc")
				End If

				Dim pi As Reflection.PropertyInfo = GetType(T).GetProperty(prop)
				If pi Is Nothing Then
					' The property is looked up by its exact, case-sensitive name. An unknown name
					' throws instead of returning the input unsorted.
					Throw New Exception("Property '" & prop & "' not found in '" & GetType(T).Name & "'")
				End If

				If isDescending Then
					ret = list.OrderByDescending(Function(s) pi.GetValue(s, Nothing))
				Else
					ret = list.OrderBy(Function(s) pi.GetValue(s, Nothing))
				End If
			Else
				' A null or blank expression returns the input unchanged.
				ret = list
			End If

			Return ret
		End Function

		' Inserts the single entry in front of the rest of the entries and returns them all as one collection.
		Public Function TogetherWith(Of T)(ByVal singleItem As T, ByVal ParamArray theRest() As T) As IEnumerable(Of T)
			Dim returner As List(Of T) = theRest.ToList()
			returner.Insert(0, singleItem)
			Return returner
		End Function

		Public Function MapOver(Of T, Y)(ByVal operation As Func(Of T, Y), ByVal collection As IEnumerable(Of T)) As IEnumerable(Of Y)
			Return collection.Select(operation)
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Public Function [In](Of T)(ByVal source As T, ByVal ParamArray collection() As T) As Boolean
			Return collection.Contains(source)
		End Function
	End Module
End Namespace
