' Looks up a key and returns the type's default value (Nothing, 0 or False) when the key is
' absent.
Imports System.Runtime.CompilerServices

Namespace Utility.Extensions
	Public Module DictionaryExtension

		<Extension()>
		Public Function GetValueOrDefault(Of TKey, TValue)(ByVal d As IDictionary(Of TKey, TValue), ByVal key As TKey) As TValue
			Dim val As TValue
			If d.TryGetValue(key, val) Then
				Return val
			End If
			Return Nothing
		End Function

	End Module

End Namespace
