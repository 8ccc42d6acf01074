Public Class FieldHelper

	''' <summary>
	''' Values are implicit and run from 0 in declaration order, so inserting a name shifts every
	''' later value.
	''' </summary>
	Public Enum ReservedFieldNames
		'Changes how RetrieveIdentityFields is created i.e. you can create a FieldArtifactTypeID = DocumentArtifactTypeID, FieldAssociatetaToFieldID ReflectedFieldID, FieldDisplayName = "ArtifactID"
		'it's very important the ArtifactID comes first so that our first field group query makes sense
		ArtifactID
		SystemCreatedOn
		SystemCreatedBy
		SystemCreated
		Created
		CreatedOn
		CreatedBy
		SystemLastModifiedOn
		SystemLastModifiedBy
		SystemLastModified
		LastModified
		LastModifiedOn
		LastModifiedBy
		Folder
		FolderName
	End Enum

	''' <summary>
	''' SystemCreatedBy is an ID not the name
	''' </summary>
	''' <returns></returns>
	Public Shared Function GetListOfSystemUserColumnNames() As List(Of String)
		' A new list is built on each call, so callers may change it without affecting others.
		Return New List(Of String) From {ReservedFieldNames.SystemCreatedBy.ToString,
			ReservedFieldNames.SystemLastModifiedBy.ToString,
			"CreatedByName",
			"LastModifiedByName",
			"CreatedByFullName",
			"ModifiedByFullName"}
	End Function
	''' <summary>
	''' Artifact base fields always qualify. Otherwise the field needs FieldArtifactId -1 and an
	''' exact, case-sensitive column name match. A Nothing field throws.
	''' </summary>
	Public Shared Function IsPotentialSystemUserField(ByVal field As Relativity.ViewFieldInfo) As Boolean
		If field.FieldIsArtifactBaseField Then
			Return True
		ElseIf field.FieldArtifactId = -1 AndAlso GetListOfSystemUserColumnNames().Contains(field.AvfColumnName) Then
			Return True
		Else
			Return False
		End If
	End Function

End Class
