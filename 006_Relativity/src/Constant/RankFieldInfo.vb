' Exposes one module-level ViewFieldInfo through the read-only RankField property, prepared once
' when the module is first used.
Namespace Constant 
Public Module RankFieldInfo
	''' <summary>
	''' Only the listed string properties are set to empty strings. Any other members keep their
	''' type defaults.
	''' </summary>
	Private _emptyField As ViewFieldInfo = New ViewFieldInfo() With {.AllowFieldName = String.Empty, .ArtifactTypeTableName = String.Empty, .AvfColumnName = String.Empty, .AvfHeaderName = String.Empty, .ConnectorFieldName = String.Empty, .DataSource = String.Empty, .DisplayName = String.Empty, .FormatString = String.Empty, .ParentFileFieldDisplayName = String.Empty, .RelationalTableColumnName = String.Empty, .RelationalTableColumnName2 = String.Empty, .RelationalTableName = String.Empty, .SourceFieldName = String.Empty}
	Public ReadOnly Property RankField() As ViewFieldInfo
		Get
			Return _emptyField
		End Get
	End Property

End Module
End Namespace
