Imports System.Configuration

Namespace Config
	''' <summary>
	''' Reads settings sections from the application's config file. A section declared there with
	''' System.Configuration.DictionarySectionHandler reads back as an IDictionary.
	''' </summary>
	Public NotInheritable Class Manager

		Private Sub New()
		End Sub

		''' <summary>
		''' Nothing when the config file has no such section.
		''' </summary>
		Public Shared Function GetConfig(ByVal sectionName As String) As IDictionary
			Return TryCast(ConfigurationManager.GetSection(sectionName), IDictionary)
		End Function

		Public Shared Function GetValue(ByVal settings As IDictionary, ByVal key As String, ByVal defaultValue As Object) As Object
			If settings Is Nothing OrElse settings(key) Is Nothing Then Return defaultValue
			Return settings(key)
		End Function

		''' <summary>
		''' A missing or non-numeric value gives the default.
		''' </summary>
		Public Shared Function GetSafeInt32Value(ByVal settings As IDictionary, ByVal key As String, ByVal defaultValue As Int32) As Int32
			Dim value As Int32
			If Int32.TryParse(Convert.ToString(GetValue(settings, key, Nothing)), value) Then Return value
			Return defaultValue
		End Function

	End Class
End Namespace
