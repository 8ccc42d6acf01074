Imports System.Runtime.Serialization

''' <summary>
''' A field as a column of a view: the descriptor that queries select, filter and sort on.
''' Written for the build from its callers (SearchRankViewFieldInfo sets the fields, the
''' EditColumn classes and Condition copy it, the condition builders and FieldHelper read it).
''' </summary>
<Serializable>
<DataContract>
Public Class ViewFieldInfo

	''' <summary>
	''' Every field is Protected and marked DataMember, and the class is also Serializable, so
	''' data-contract and binary serialization both carry the same set of fields. A field added here
	''' needs the attribute and a line in the copy constructor, or it is lost in a round trip or a
	''' copy.
	''' </summary>
	<DataMember> Protected _fieldArtifactId As Integer
	<DataMember> Protected _avfId As Integer
	<DataMember> Protected _fieldType As FieldTypeHelper.FieldType
	<DataMember> Protected _category As FieldCategory
	<DataMember> Protected _connectorFieldCategory As FieldCategory
	<DataMember> Protected _displayName As String
	<DataMember> Protected _avfColumnName As String
	<DataMember> Protected _avfHeaderName As String
	<DataMember> Protected _allowFieldName As String
	''' <summary>
	''' This field has no property in this class. The same holds for the AVF id, the connector
	''' category, the source and connector ids, the linked flag, the code type, the Unicode flag,
	''' the parent file id and the associative type. All of them are reached only through Protected
	''' access from subclasses and through the copy constructor.
	''' </summary>
	<DataMember> Protected _columnSource As ColumnSourceType
	<DataMember> Protected _dataSource As String
	<DataMember> Protected _sourceFieldName As String
	<DataMember> Protected _sourceFieldArtifactTypeID As Integer
	<DataMember> Protected _sourceFieldArtifactID As Integer
	<DataMember> Protected _connectorFieldArtifactID As Integer
	<DataMember> Protected _sourceFieldArtifactTypeTableName As String
	<DataMember> Protected _connectorFieldName As String
	<DataMember> Protected _isLinked As Boolean
	<DataMember> Protected _fieldCodeTypeID As Integer
	<DataMember> Protected _artifactTypeID As Integer
	<DataMember> Protected _artifactTypeTableName As String
	<DataMember> Protected _fieldIsArtifactBaseField As Boolean
	<DataMember> Protected _formatString As String
	<DataMember> Protected _isUnicodeEnabled As Boolean
	<DataMember> Protected _parentFileFieldArtifactID As Integer
	<DataMember> Protected _parentFileFieldDisplayName As String
	<DataMember> Protected _associativeArtifactTypeID As Integer
	<DataMember> Protected _relationalTableName As String
	<DataMember> Protected _relationalTableColumnName As String
	<DataMember> Protected _relationalTableColumnName2 As String

	''' <summary>
	''' Leaves each field at its type's default: 0, False, Nothing for strings, and the enum member
	''' with value 0, which for ColumnSourceType is MainTable. The example program builds fields
	''' this way and fills them with an object initializer.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Copies every value of the given field.
	''' </summary>
	Public Sub New(ByVal viewFieldInfo As ViewFieldInfo)
		' Copies member by member. Integers, flags and enums are copied by value, and strings are
		' immutable, so changing either instance afterwards leaves the other as it was. A Nothing
		' argument fails with NullReferenceException at this first read.
		_fieldArtifactId = viewFieldInfo._fieldArtifactId
		_avfId = viewFieldInfo._avfId
		_fieldType = viewFieldInfo._fieldType
		_category = viewFieldInfo._category
		_connectorFieldCategory = viewFieldInfo._connectorFieldCategory
		_displayName = viewFieldInfo._displayName
		_avfColumnName = viewFieldInfo._avfColumnName
		_avfHeaderName = viewFieldInfo._avfHeaderName
		_allowFieldName = viewFieldInfo._allowFieldName
		_columnSource = viewFieldInfo._columnSource
		_dataSource = viewFieldInfo._dataSource
		_sourceFieldName = viewFieldInfo._sourceFieldName
		_sourceFieldArtifactTypeID = viewFieldInfo._sourceFieldArtifactTypeID
		_sourceFieldArtifactID = viewFieldInfo._sourceFieldArtifactID
		_connectorFieldArtifactID = viewFieldInfo._connectorFieldArtifactID
		_sourceFieldArtifactTypeTableName = viewFieldInfo._sourceFieldArtifactTypeTableName
		_connectorFieldName = viewFieldInfo._connectorFieldName
		_isLinked = viewFieldInfo._isLinked
		_fieldCodeTypeID = viewFieldInfo._fieldCodeTypeID
		_artifactTypeID = viewFieldInfo._artifactTypeID
		_artifactTypeTableName = viewFieldInfo._artifactTypeTableName
		_fieldIsArtifactBaseField = viewFieldInfo._fieldIsArtifactBaseField
		_formatString = viewFieldInfo._formatString
		_isUnicodeEnabled = viewFieldInfo._isUnicodeEnabled
		_parentFileFieldArtifactID = viewFieldInfo._parentFileFieldArtifactID
		_parentFileFieldDisplayName = viewFieldInfo._parentFileFieldDisplayName
		_associativeArtifactTypeID = viewFieldInfo._associativeArtifactTypeID
		_relationalTableName = viewFieldInfo._relationalTableName
		_relationalTableColumnName = viewFieldInfo._relationalTableColumnName
		_relationalTableColumnName2 = viewFieldInfo._relationalTableColumnName2
	End Sub

	Public Property FieldArtifactId() As Integer
		Get
			Return _fieldArtifactId
		End Get
		Set(ByVal value As Integer)
			_fieldArtifactId = value
		End Set
	End Property

	''' <summary>
	''' The example program sets this from FieldTypeHelper.Parse with "Integer" or "Varchar". It
	''' passes the same value to FieldTypeHelper.GetText and IsColumnBasedFieldType.
	''' </summary>
	Public Property FieldType() As FieldTypeHelper.FieldType
		Get
			Return _fieldType
		End Get
		Set(ByVal value As FieldTypeHelper.FieldType)
			_fieldType = value
		End Set
	End Property

	Public Property Category() As FieldCategory
		Get
			Return _category
		End Get
		Set(ByVal value As FieldCategory)
			_category = value
		End Set
	End Property

	''' <summary>
	''' In the example program this is the text before the operator, for example "Size" for the
	''' argument "Size&gt;10".
	''' </summary>
	Public Property DisplayName() As String
		Get
			Return _displayName
		End Get
		Set(ByVal value As String)
			_displayName = value
		End Set
	End Property

	''' <summary>
	''' Render in the example program prints this as a condition's left side. The example fills it
	''' from SqlNameHelper.GetSqlFriendlyName of the display name, not from the raw name.
	''' </summary>
	Public Property AvfColumnName() As String
		Get
			Return _avfColumnName
		End Get
		Set(ByVal value As String)
			_avfColumnName = value
		End Set
	End Property

	Public Property AvfHeaderName() As String
		Get
			Return _avfHeaderName
		End Get
		Set(ByVal value As String)
			_avfHeaderName = value
		End Set
	End Property

	Public Property AllowFieldName() As String
		Get
			Return _allowFieldName
		End Get
		Set(ByVal value As String)
			_allowFieldName = value
		End Set
	End Property

	Public Property DataSource() As String
		Get
			Return _dataSource
		End Get
		Set(ByVal value As String)
			_dataSource = value
		End Set
	End Property

	Public Property SourceFieldName() As String
		Get
			Return _sourceFieldName
		End Get
		Set(ByVal value As String)
			_sourceFieldName = value
		End Set
	End Property

	Public Property ConnectorFieldName() As String
		Get
			Return _connectorFieldName
		End Get
		Set(ByVal value As String)
			_connectorFieldName = value
		End Set
	End Property

	''' <summary>
	''' This and ArtifactTypeTableName are separate fields, so setting one leaves the other as it
	''' was.
	''' </summary>
	Public Property ArtifactTypeID() As Integer
		Get
			Return _artifactTypeID
		End Get
		Set(ByVal value As Integer)
			_artifactTypeID = value
		End Set
	End Property

	Public Property ArtifactTypeTableName() As String
		Get
			Return _artifactTypeTableName
		End Get
		Set(ByVal value As String)
			_artifactTypeTableName = value
		End Set
	End Property

	Public Property FieldIsArtifactBaseField() As Boolean
		Get
			Return _fieldIsArtifactBaseField
		End Get
		Set(ByVal value As Boolean)
			_fieldIsArtifactBaseField = value
		End Set
	End Property

	''' <summary>
	''' The value is stored and copied as given; this class applies no formatting with it.
	''' </summary>
	Public Property FormatString() As String
		Get
			Return _formatString
		End Get
		Set(ByVal value As String)
			_formatString = value
		End Set
	End Property

	''' <summary>
	''' Stored apart from _parentFileFieldArtifactID, which has no property here; the copy
	''' constructor keeps the two together.
	''' </summary>
	Public Property ParentFileFieldDisplayName() As String
		Get
			Return _parentFileFieldDisplayName
		End Get
		Set(ByVal value As String)
			_parentFileFieldDisplayName = value
		End Set
	End Property

	''' <summary>
	''' RelationalTableName and the two column names after it are independent strings. This class
	''' neither checks them against each other nor derives one from another.
	''' </summary>
	Public Property RelationalTableName() As String
		Get
			Return _relationalTableName
		End Get
		Set(ByVal value As String)
			_relationalTableName = value
		End Set
	End Property

	Public Property RelationalTableColumnName() As String
		Get
			Return _relationalTableColumnName
		End Get
		Set(ByVal value As String)
			_relationalTableColumnName = value
		End Set
	End Property

	Public Property RelationalTableColumnName2() As String
		Get
			Return _relationalTableColumnName2
		End Get
		Set(ByVal value As String)
			_relationalTableColumnName2 = value
		End Set
	End Property

End Class
