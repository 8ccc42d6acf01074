Namespace Utility
	Public NotInheritable Class Stream

		Private Sub New()
		End Sub

		''' <summary>
		''' A readable stream over the text's UTF-8 bytes, positioned at the start.
		''' </summary>
		Public Shared Function CreateStream(ByVal input As String) As System.IO.Stream
			Return New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(input))
		End Function

	End Class
End Namespace
