Namespace Utility
	Public NotInheritable Class SHA1

		Private Sub New()
		End Sub

		''' <summary>
		''' The SHA1 hash of the rest of the stream, as 40 upper-case hex digits.
		''' </summary>
		Public Shared Function GenerateHashForStream(ByVal stream As System.IO.Stream) As String
			Using algorithm As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()
				Return Strings.GetHashStringFromHashBytes(algorithm.ComputeHash(stream))
			End Using
		End Function

	End Class
End Namespace
