Imports System.Configuration

Namespace Config
	''' <summary>
	''' Reads settings sections from the application's config file. A section declared there with
	''' System.Configuration.DictionarySectionHandler reads back as an IDictionary. When the data
	''' layer has a connection string, the section's values in the database's Configuration table
	''' (this machine's, else the shared ones) stand over the file's.
	''' </summary>
	Public NotInheritable Class Manager

		Private Shared ReadOnly _values As New Collection()
		Private Shared ReadOnly _dictionaryFactory As IConfigDictionaryFactory = New SqlServerDictionaryFactory()

		Private Sub New()
		End Sub

		''' <summary>
		''' Nothing when neither the config file nor the database has such a section.
		''' </summary>
		Public Shared Function GetConfig(ByVal sectionName As String) As IDictionary
			Dim settings As IDictionary = TryCast(ConfigurationManager.GetSection(sectionName), IDictionary)
			If String.IsNullOrEmpty(Data.RowDataGateway.ConnectionString.Instance.BuildConnectionString()) Then Return settings
			Dim stored As IDictionary
			SyncLock _values
				stored = _dictionaryFactory.GetDictionary(sectionName, _values)
			End SyncLock
			If stored.Count = 0 Then Return settings
			Dim merged As New Hashtable(StringComparer.OrdinalIgnoreCase)
			For Each source As IDictionary In {settings, stored}
				If source Is Nothing Then Continue For
				For Each entry As DictionaryEntry In source
					merged(entry.Key) = entry.Value
				Next
			Next
			Return merged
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
