' Tests whether a value lies in an inclusive range, so 5.Between(1, 5) is True.
Namespace Utility.Extensions
	Public Module Comparable
		<System.Runtime.CompilerServices.Extension()> _
		Public Function Between(Of T As IComparable)(ByVal source As T, ByVal lower As T, ByVal upper As T) As Boolean
			Return source.CompareTo(lower) >= 0 AndAlso Not (source.CompareTo(upper) > 0)
		End Function
	End Module
End Namespace
