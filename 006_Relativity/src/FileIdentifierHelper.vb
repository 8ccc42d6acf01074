''' <summary>
''' Builds text identifiers for a document's full-text and native files and for production images.
''' </summary>
Public Class FileIdentifierHelper
	Public Shared Function CreateIdentifierForFullTextFile(ByVal documentArtifactID As Int32) As String
		Return "DOC" & documentArtifactID.ToString & "_FULLTEXT"
	End Function

	Public Shared Function CreateIdentifierForNative(ByVal documentArtifactID As Int32) As String
		Return "DOC" & documentArtifactID.ToString & "_NATIVE"
	End Function

	Public Shared Function CreateIdentifierForProductionImage(ByVal productionArtifactID As Int32, ByVal productionBatesNumber As String) As String
		' Joins the two parts with an underscore: 1040 and "ABC0001" give "1040_ABC0001".
		Return productionArtifactID.ToString & "_" & productionBatesNumber
	End Function

End Class
