''' <summary>
''' The artifact types that Query.ArtifactType takes: the value becomes the type's id and the name
''' its table name. Written for the build; Document is 10, the artifact type id the load-file
''' client (part 015) imports documents under.
''' </summary>
Public Enum ArtifactType
	Document = 10
End Enum
