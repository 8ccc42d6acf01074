' Exposes MonthDifference as a DateTime extension and passes both dates on in the same order; the
' module has Friend visibility.
Imports System.Runtime.CompilerServices

Namespace Utility.Extensions
	Module DateTimeExtension
		<Extension()> _
		Public Function MonthDifference(ByVal d As System.DateTime, ByVal toCompare As System.DateTime) As Int32
			Return DateTime.MonthDifference(d, toCompare)
		End Function
	End Module
End Namespace
