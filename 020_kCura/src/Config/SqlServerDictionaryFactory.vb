Namespace Config
	''' <summary>
	''' Gives a section's values read from the database's Configuration table for this machine.
	''' </summary>
	Public Class SqlServerDictionaryFactory
		Implements IConfigDictionaryFactory

		Public Function GetDictionary(ByVal sectionName As String, ByVal collection As Collection) As DictionaryBase Implements IConfigDictionaryFactory.GetDictionary
			Dim dictionary As New SqlServerDictionary(sectionName, collection, Config.WorkstationID)
			dictionary.Refresh()
			Return dictionary
		End Function

	End Class
End Namespace
