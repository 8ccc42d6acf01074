Namespace Config
	''' <summary>
	''' Instance settings by section and name, read from the sections of the application's config
	''' file through Manager.
	''' </summary>
	Public Class Bundle

		Public Shared ReadOnly Property Instance As New Bundle()

		''' <summary>
		''' Nothing when the section or the value is missing.
		''' </summary>
		Public Function GetString(ByVal section As String, ByVal name As String) As String
			Dim value As Object = Manager.GetValue(Manager.GetConfig(section), name, Nothing)
			Return If(value Is Nothing, Nothing, value.ToString())
		End Function

	End Class
End Namespace
