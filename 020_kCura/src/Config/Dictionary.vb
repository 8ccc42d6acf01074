Namespace Config
	''' <summary>
	''' One settings section. Its values live in the shared Collection; a subclass fills them in
	''' UpdateValues.
	''' </summary>
	Public MustInherit Class Dictionary
		Inherits DictionaryBase

		Protected _sectionName As String
		Protected _valuesCollection As Collection

		Public Sub New(ByVal sectionName As String, ByVal valuesCollection As Collection)
			_sectionName = sectionName
			_valuesCollection = valuesCollection
		End Sub

		Protected MustOverride Sub UpdateValues()

	End Class
End Namespace
