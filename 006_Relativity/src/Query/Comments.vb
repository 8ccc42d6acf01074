' Carries descriptive metadata about a query (source artifact, artifact type, workspace, query
' type, ad hoc flag) as a serializable object. XML serialization skips the nullable id and the
' boolean flag. In their place it writes two derived text properties, ArtifactID and QuerySource,
' which are recomputed from those fields on every read.
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization

Namespace Query
	<Serializable()>
	Public Class Comments
		Private _SourceArtifactID As Integer?
		Private _ArtifactTypeID As Integer
		Private _WorkspaceID As Integer
		Private _QueryType As Query.QueryType
		Private _IsAdHocSearch As Boolean

		Public Sub New()
		End Sub

		''' <summary>
		''' Left out of XML output; ArtifactID is written instead, in text form.
		''' </summary>
		<XmlIgnore()>
		Public Property SourceArtifactID() As Integer?
			Get
				Return _SourceArtifactID
			End Get
			Set(ByVal value As Integer?)
				_SourceArtifactID = value
			End Set
		End Property

		Public Property ArtifactID() As String
			Get
				' Only a positive id appears: 42 gives "42", while 0, a negative value or no value
				' gives an empty string.
				Return If(Me.SourceArtifactID.HasValue AndAlso Me.SourceArtifactID.Value > 0, Me.SourceArtifactID.ToString(), String.Empty)
			End Get
			Set(ByVal value As String)
				Throw New NotImplementedException()
			End Set
		End Property

		Public Property ArtifactTypeID() As Integer
			Get
				Return _ArtifactTypeID
			End Get
			Set(ByVal value As Integer)
				_ArtifactTypeID = value
			End Set
		End Property

		Public Property WorkspaceID() As Integer
			Get
				Return _WorkspaceID
			End Get
			Set(ByVal value As Integer)
				_WorkspaceID = value
			End Set
		End Property

		Public Property QueryType() As Query.QueryType
			Get
				Return _QueryType
			End Get
			Set(ByVal value As Query.QueryType)
				_QueryType = value
			End Set
		End Property

		<XmlIgnore()>
		Public Property IsAdHocSearch() As Boolean
			Get
				Return _IsAdHocSearch
			End Get
			Set(ByVal value As Boolean)
				_IsAdHocSearch = value
			End Set
		End Property

		Public Property QuerySource() As String
			Get
				' The XML output carries this label instead of the raw IsAdHocSearch flag.
				Return If(Me.IsAdHocSearch, "Ad Hoc Search", "View or Search")
			End Get
			Set(ByVal value As String)
				Throw New NotImplementedException()
			End Set
		End Property
	End Class
End Namespace
