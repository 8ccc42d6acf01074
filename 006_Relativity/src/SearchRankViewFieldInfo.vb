''' <summary>
''' A ViewFieldInfo for the SearchRank column whose constructor sets every inherited field it lists
''' to a fixed value rather than loading it; the class is marked for both binary and data-contract
''' serialization.
''' </summary>
<System.Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class SearchRankViewFieldInfo
	Inherits ViewFieldInfo

	''' <summary>
	''' Shadows hides a member of the same name in ViewFieldInfo; the constructor uses this -2 as
	''' both the field ID and the view-field ID.
	''' </summary>
	Public Shadows Const SEARCHRANK_FIELD_ARTIFACT_ID As Integer = -2
	Public Const SEARCHRANK_FIELD_NAME As String = "SearchRank"

	Public Sub New()
		_fieldArtifactId = SEARCHRANK_FIELD_ARTIFACT_ID
		_avfId = SEARCHRANK_FIELD_ARTIFACT_ID
		' The rank is typed as Integer, and the string fields below are set to empty strings
		' rather than left as Nothing.
		_fieldType = FieldTypeHelper.FieldType.Integer
		_category = FieldCategory.Generic
		_connectorFieldCategory = FieldCategory.Generic
		_displayName = String.Empty
		_avfColumnName = String.Empty
		_avfHeaderName = String.Empty
		_allowFieldName = String.Empty
		_columnSource = ColumnSourceType.MainTable
		_dataSource = String.Empty
		_sourceFieldName = String.Empty
		_sourceFieldArtifactTypeID = -1
		_sourceFieldArtifactID = -1
		_connectorFieldArtifactID = -1
		_sourceFieldArtifactTypeTableName = String.Empty
		_connectorFieldName = String.Empty
		_isLinked = False
		_fieldCodeTypeID = -1
		_artifactTypeID = -1
		_artifactTypeTableName = String.Empty
		_fieldIsArtifactBaseField = True
		_formatString = String.Empty
		_isUnicodeEnabled = False
		_parentFileFieldArtifactID = -1
		_parentFileFieldDisplayName = String.Empty
		_associativeArtifactTypeID = -1
		_relationalTableName = String.Empty
		_relationalTableColumnName = String.Empty
		_relationalTableColumnName2 = String.Empty
	End Sub

End Class
