' Names the table and columns that map a field artifact ID to an external field name.
Namespace Processing
	Public Class FieldMapping
		Public Const FIELD_MAPPING_TABLE_NAME As String = "FieldMapping"
		Public Const FIELD_MAPPING_FIELD_ARTIFACT_COLUMN As String = "FieldArtifactId"
		Public Const FIELD_MAPPING_EXTERNAL_SOURCE_COLUMN As String = "ExternalFieldName"
	End Class
End Namespace
