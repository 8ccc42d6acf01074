'Field information used when creating workspace views (choose fields)
Public Class FieldInfoBase
	Private _artifactID As Int32
	Private _category As FieldCategory
	''' <summary>
	''' Until it is set, this holds 0, which is Varchar, not Empty (-1). ArtifactID, TextLength and
	''' CodeTypeID likewise start at 0.
	''' </summary>
	Private _type As FieldTypeHelper.FieldType
	Private _displayName As String
	Private _textLength As Int32
	Private _codeTypeID As Int32
	Private _EnableDataGrid As Boolean

	Public Sub New()
	End Sub

	Public Property ArtifactID() As Int32
		Get
			Return _artifactID
		End Get
		Set(ByVal Value As Int32)
			_artifactID = Value
		End Set
	End Property
	Public Property Category() As FieldCategory
		Get
			Return _category
		End Get
		Set(ByVal Value As FieldCategory)
			_category = Value
		End Set
	End Property
	Public Property Type() As FieldTypeHelper.FieldType
		Get
			Return _type
		End Get
		Set(ByVal Value As FieldTypeHelper.FieldType)
			_type = Value
		End Set
	End Property
	Public Property DisplayName() As String
		Get
			Return _displayName
		End Get
		Set(ByVal Value As String)
			_displayName = Value
		End Set
	End Property
	Public Property TextLength() As Int32
		Get
			Return _textLength
		End Get
		Set(ByVal Value As Int32)
			_textLength = Value
		End Set
	End Property
	Public Property CodeTypeID() As Int32
		Get
			Return _codeTypeID
		End Get
		Set(ByVal Value As Int32)
			_codeTypeID = Value
		End Set
	End Property

	Public Property EnableDataGrid() As Boolean
		Get
			Return _EnableDataGrid
		End Get
		Set(ByVal Value As Boolean)
			_EnableDataGrid = Value
		End Set
	End Property
	''' <summary>
	''' The column name is derived from the display name on every call rather than stored, so
	''' changing DisplayName changes the result. If DisplayName was never set, _displayName is
	''' passed as Nothing.
	''' </summary>
	Public Function GetColumnName() As String
		Return Relativity.SqlNameHelper.GetSqlFriendlyName(_displayName)
	End Function
End Class
