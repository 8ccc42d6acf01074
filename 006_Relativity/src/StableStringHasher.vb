Friend Module StableStringHasher
	''' <summary>
	''' Computes a stable hashcode for the given string using the Fowler-Noll-Vo algorithm.
	''' </summary>
	''' <param name="s">The string to hash.</param>
	''' <returns>A hashcode that will be stable across processes and platforms.</returns>
	Friend Function ComputeStringHash(s As String) As UInteger
		' See http://en.wikipedia.org/wiki/Fowler%E2%80%93Noll%E2%80%93Vo_hash_function
		Dim hash As UInteger = 2166136261UI
		' Null returns the offset basis, the same hash as an empty string.
		If s IsNot Nothing Then
			For i As Integer = 0 To s.Length - 1
				' One step for each UTF-16 code unit, not for each byte.
				hash = (CUInt(AscW(s(i))) Xor hash) * 16777619UI
			Next
		End If
		Return hash
	End Function
End Module
