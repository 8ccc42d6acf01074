' Contract for building a dictionary from a named section and collection.
Namespace Config

	Public Interface IConfigDictionaryFactory

		Function GetDictionary(ByVal sectionName As String, ByVal collection As Collection) As System.Collections.DictionaryBase

	End Interface


End Namespace
