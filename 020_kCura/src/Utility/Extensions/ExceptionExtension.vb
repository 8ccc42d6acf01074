' Walks an exception chain lazily. It yields the given exception first, then each InnerException
' in turn, stopping when one is Nothing; a null argument yields nothing.
Imports System.Runtime.CompilerServices

Namespace Utility.Extensions
	Public Module ExceptionExtension

		<ExtensionAttribute()> _
		Public Iterator Function GetNestedExceptions(ByVal exception As System.Exception) As IEnumerable(Of System.Exception)
			Dim innerException As Exception = exception
			Do While innerException IsNot Nothing
				Yield innerException
				innerException = innerException.InnerException
			Loop
		End Function
	End Module
End Namespace
