''' <summary>
''' Holds one choice record: its order, code type ID, name, artifact ID and parent artifact ID.
''' Callers either build it empty and fill it through the properties, or pass a DataRow. That row
''' needs the columns "Order", "CodeTypeID", "Name", "ArtifactID" and "ParentArtifactID". A DBNull
''' in an Int32 column makes CType throw. With the empty constructor, Name starts as an empty string
''' and the Int32 fields start at zero.
''' </summary>
Public Class ChoiceInfo

	Private _order As Int32
	Private _codeTypeID As Int32
	Private _name As String = String.Empty
	Private _artifactID As Int32
	Private _parentArtifactID As Int32

	#Region "PublicProperties"

	Public Property Order() As Int32
		Get
			Return _order
		End Get
		Set(ByVal value As Int32)
			_order = value
		End Set
	End Property

	Public Property CodeTypeID() As Int32
		Get
			Return _codeTypeID
		End Get
		Set(ByVal value As Int32)
			_codeTypeID = value
		End Set
	End Property

	Public Property Name() As String
		Get
			Return _name
		End Get
		Set(ByVal value As String)
			_name = value
		End Set
	End Property

	Public Property ArtifactID() As Int32
		Get
			Return _artifactID
		End Get
		Set(ByVal value As Int32)
			_artifactID = value
		End Set
	End Property

	Public Property ParentArtifactID() As Int32
		Get
			Return _parentArtifactID
		End Get
		Set(ByVal value As Int32)
			_parentArtifactID = value
		End Set
	End Property

	#End Region

	#Region "Constructors"

	Public Sub New()
	End Sub

	Public Sub New(ByVal row As DataRow)
		_order = CType(row("Order"), Int32)
		_codeTypeID = CType(row("CodeTypeID"), Int32)
		_name = CType(row("Name"), String)
		_artifactID = CType(row("ArtifactID"), Int32)
		_parentArtifactID = CType(row("ParentArtifactID"), Int32)
	End Sub

	#End Region

End Class
