Namespace Config
	''' <summary>
	''' One settings section. Its values live in the shared Collection; a subclass fills them in
	''' UpdateValues, and Refresh copies them in as this dictionary's entries.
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

		''' <summary>
		''' Reads the section's values again and holds them as this dictionary's entries.
		''' </summary>
		Public Sub Refresh()
			UpdateValues()
			Me.InnerHashtable.Clear()
			Dim values As Hashtable = TryCast(_valuesCollection.SectionHash(_sectionName), Hashtable)
			If values Is Nothing Then Return
			For Each entry As DictionaryEntry In values
				Me.InnerHashtable(entry.Key) = entry.Value
			Next
		End Sub

	End Class
End Namespace
