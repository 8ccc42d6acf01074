''' <summary>
''' Folder node that links to its parent both by object and by ID.
''' </summary>
Public Class FolderInfo

	Public Property Parent() As FolderInfo
	Public Property ParentArtifactID() As Int32
	Public Property ArtifactID() As Int32
	Public Property Name() As String

End Class
