' Holds an artifact type's numeric id and table name as a data-contract value. Every table name
' passes through SqlNameHelper.GetSqlFriendlyName before it is stored.
Imports System.Runtime.Serialization

Namespace Query
	<Serializable(), DataContract()> _
	Public Class ArtifactType
		<DataMember()> Private _tableName As String
		Public ReadOnly Property TableName() As String
			Get
				Return _tableName
			End Get
		End Property

		<DataMember()> Private _id As Integer
		Public ReadOnly Property Id() As Integer
			Get
				Return _id
			End Get
		End Property

		Public Sub New(ByVal id As Integer, ByVal tableName As String)
			Me._id = id
			Me._tableName = SqlNameHelper.GetSqlFriendlyName(tableName)
		End Sub

		Public Sub New(ByVal artifactType As Relativity.ArtifactType)
			' Reuses the main constructor, so this input's integer value and ToString text get the
			' same name conversion.
			Me.New(CInt(artifactType), artifactType.ToString)
		End Sub

		Protected Sub New()

		End Sub

	End Class
End Namespace
