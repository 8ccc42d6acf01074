Namespace Config
	''' <summary>
	''' One settings section. Its values live in the shared Collection; a subclass fills them in
	''' UpdateValues, which runs when a value is first read.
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

		Protected Overrides Function OnGet(ByVal key As Object, ByVal currentValue As Object) As Object
			If _valuesCollection.SectionHash(_sectionName) Is Nothing Then UpdateValues()
			Dim section As Hashtable = CType(_valuesCollection.SectionHash(_sectionName), Hashtable)
			Return If(section Is Nothing, Nothing, section(key))
		End Function

	End Class
End Namespace
