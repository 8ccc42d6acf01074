' Describes where query output goes: an optional database name, a schema, a table name and a
' master-database-prefix flag, plus output options. Callers cannot use the value constructors
' directly, because they are private and the parameterless one is protected. Instances are
' therefore made by the three shared factories or by derived classes.
Namespace Query
<Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class Destination
    <System.Runtime.Serialization.DataMember()> Private _dbName As String
    <System.Runtime.Serialization.DataMember()> Private _tableName As String
    <System.Runtime.Serialization.DataMember()> Private _masterDbPrefix As Boolean
    <System.Runtime.Serialization.DataMember()> Private _schemaName As String


    Private Sub New(ByVal dbName As String, ByVal tableName As String, ByVal appendMasterDatabasePrefix As Boolean)
        ' Every destination built through this overload gets the schema "eddsdbo".
        Me.New(dbName, "eddsdbo", tableName, appendMasterDatabasePrefix)
    End Sub

    Private Sub New(ByVal dbName As String, ByVal schemaName As String, ByVal tableName As String, ByVal appendMasterDatabasePrefix As Boolean)
        _dbName = dbName
        _tableName = tableName
        _masterDbPrefix = appendMasterDatabasePrefix
        _schemaName = schemaName
        ' These two options are explicitly False. IncludeRankColumn and SelectFinalRowCount keep
        ' their initializer value of True.
        Me.MaintainSortOrder = False
        Me.InsertIntoExistingTable = False
    End Sub

    Protected Sub New()

    End Sub

    Public Property MaintainSortOrder() As Boolean
    Public Property InsertIntoExistingTable() As Boolean
    Public Property IncludeRankColumn() As Boolean = True
    Public Property SelectFinalRowCount() As Boolean = True

    ''' <summary>
    ''' The only factory that names a database and sets the prefix flag, and it uses the default
    ''' schema.
    ''' </summary>
    Public Shared Function GetMasterDatabaseDestination(ByVal tableName As String) As Destination
        Return New Destination("EDDS", tableName, True)
    End Function

    Public Shared Function GetResourcesDestination(ByVal tableName As String) As Destination
        ' Leaves the database unset and overrides the schema with "Resource".
        Return New Destination(Nothing, "Resource", tableName, False)
    End Function

    Public Shared Function GetNewLocalDestination(ByVal tableName As String) As Destination
        ' Leaves the database unset, so HasDbSpecification is False.
        Return New Destination(Nothing, tableName, False)
    End Function

    Public ReadOnly Property HasDbSpecification() As Boolean
        Get
            ' Treats both Nothing and an empty string as having no database.
            Return Not String.IsNullOrEmpty(_dbName)
        End Get
    End Property

    Public ReadOnly Property AppendMasterDatabasePrefix() As Boolean
        Get
            Return _masterDbPrefix
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return _dbName
        End Get
    End Property

    Public ReadOnly Property SchemaName() As String
        Get
            Return _schemaName
        End Get
    End Property

    Public ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property
End Class
End Namespace
