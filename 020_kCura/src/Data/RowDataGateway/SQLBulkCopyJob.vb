' Turns a set of items, counted by ItemCount, into a forward-only IDataReader for a bulk copy. A
' subclass supplies the destination table, the column mappings, the item count and GetValue. Read
' moves CurrentItemIndex across the items, and GetValue should read the item at that index. Run
' packs the table name, mappings, batch size and timeout into SqlBulkCopyParameters and passes
' this object as the reader to the context's ExecuteBulkCopy. Only Read, FieldCount and GetValue
' supply data; the other reader members throw or do nothing unless overridden.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
  Public MustInherit Class SQLBulkCopyJob
    Implements IDataReader

#Region "Public Methods"

    ''' <summary>
    ''' Both Run and FieldCount call this, so each call should return the same mappings in the same
    ''' order, or the field count will not match the mappings sent with the copy.
    ''' </summary>
    Public MustOverride Function GetColumnMappings() As List(Of System.Data.SqlClient.SqlBulkCopyColumnMapping)
    ''' <summary>
    ''' Run copies this into the parameters as it stands, so no brackets are added the way the
    ''' string constructor of SqlBulkCopyParameters would add them.
    ''' </summary>
    Public MustOverride ReadOnly Property DestinationTableName As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Starts before the first item and never moves back, so one instance can be read through only
    ''' once.
    ''' </summary>
    Private _currentItemIndex As Integer = -1 '-1 because Read() will add 1, and the first time it is called should be zero.

    Public Overridable Overloads Function Read() As Boolean Implements IDataReader.Read
      Dim result As Boolean
      ' With ItemCount 3 the index goes from -1 to 0, 1 and 2, returning True each time; at 2 the
      ' test 2 < 2 fails, so False is returned and the index stays on the last item. With
      ' ItemCount 0 the first call returns False.
      If _currentItemIndex < ItemCount - 1 Then
        result = True
        _currentItemIndex += 1
      Else
        result = False
      End If
      Return result
    End Function

#End Region

    Public ReadOnly Property FieldCount As Integer Implements IDataReader.FieldCount
      Get
        ' Calls GetColumnMappings again on each access, so GetValue must handle column indexes
        ' from 0 to one less than this count.
        Return Me.GetColumnMappings.Count
      End Get
    End Property

    Public MustOverride ReadOnly Property ItemCount As Integer
    ''' <summary>
    ''' Should return the given column of the item at CurrentItemIndex, which only points at an item
    ''' after Read has returned True.
    ''' </summary>
    Public MustOverride Overloads Function GetValue(ByVal columnIndex As Int32) As Object Implements IDataReader.GetValue

    Public ReadOnly Property CurrentItemIndex As Integer
      Get
        Return _currentItemIndex
      End Get
    End Property

    ''' <summary>
    ''' Run copies this into the parameters, so a job sends 1000 instead of the parameters' default
    ''' of 10000 unless a subclass overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property BatchSize As Integer
      Get
        Return 1000
      End Get
    End Property

    Private ReadOnly Property Timeout As Integer
      Get
        ' Read from configuration on every access, not cached.
        Return Config.LongRunningQueryTimeout
      End Get
    End Property

    ''' <summary>
    ''' Executes a bulk copy to the destination Target SQL table.
    ''' </summary>
    ''' <param name="context">Context on which to run the bulk copy</param>
    Public Overloads Sub Run(context As BaseContext, copyOptions As SqlBulkCopyOptions)
      ' The parameterless constructor leaves ColumnMappings empty, so AddRange below is its only
      ' source. The timeout, batch size and options defaults in the parameters are all overwritten
      ' here.
      Dim parameters As New SqlBulkCopyParameters
      parameters.DestinationTableName = Me.DestinationTableName
      parameters.ColumnMappings.AddRange(Me.GetColumnMappings)
      parameters.BatchSize = Me.BatchSize
      parameters.Timeout = Me.Timeout
      parameters.Options = copyOptions
      ' The job itself is the data source here; any member below that throws
      ' NotImplementedException must be overridden if the context calls it.
      context.ExecuteBulkCopy(Me, parameters)
    End Sub

#Region " Unimplemented Members of IDataReader "

    ''' <summary>
    ''' Every member in this region throws NotImplementedException until a subclass overrides it.
    ''' </summary>
    Public Overridable Function GetOrdinal(ByVal name As String) As Int32 Implements IDataReader.GetOrdinal
      Throw New NotImplementedException("GetOrdinal")
    End Function

    Public Overridable ReadOnly Property Depth() As Int32 Implements IDataReader.Depth
      Get
        Throw New NotImplementedException("Depth")
      End Get
    End Property

    Public Overridable Function GetFieldType(ByVal i As Int32) As Type Implements IDataReader.GetFieldType
      Throw New NotImplementedException("GetFieldType")
    End Function

    Public Overridable Function GetDataTypeName(ByVal i As Int32) As String Implements IDataReader.GetDataTypeName
      Throw New NotImplementedException("GetDataTypeName")
    End Function

    Public Overridable Function GetName(ByVal i As Int32) As String Implements IDataReader.GetName
      Throw New NotImplementedException("GetName")
    End Function

    Public Overridable Function IsDBNull(ByVal i As Int32) As Boolean Implements IDataReader.IsDBNull
      Throw New NotImplementedException("IsDBNull")
    End Function

    Public Overridable ReadOnly Property Item(ByVal i As Int32) As Object Implements IDataReader.Item
      Get
        Throw New NotImplementedException("Item")
      End Get
    End Property

    Public Overridable ReadOnly Property Item(ByVal name As String) As Object Implements IDataReader.Item
      Get
        Throw New NotImplementedException("Item")
      End Get
    End Property

    ''' <summary>
    ''' Does nothing, so closing releases nothing and leaves the index unchanged.
    ''' </summary>
    Public Overridable Sub Close() Implements IDataReader.Close

    End Sub

    Public Overridable Function NextResult() As Boolean Implements IDataReader.NextResult
      Throw New NotImplementedException("NextResults")
    End Function

    Public Overridable ReadOnly Property IsClosed() As Boolean Implements IDataReader.IsClosed
      Get
        Throw New NotImplementedException("IsClosed")
      End Get
    End Property

    Public Overridable Function GetSchemaTable() As DataTable Implements IDataReader.GetSchemaTable
      Throw New NotImplementedException("GetSchemaTable")
    End Function

    Public Overridable ReadOnly Property RecordsAffected() As Int32 Implements IDataReader.RecordsAffected
      Get
        Throw New NotImplementedException("RecordsAffected")
      End Get
    End Property

    Public Overridable Function GetInt32(ByVal i As Int32) As Int32 Implements IDataReader.GetInt32
      Throw New NotImplementedException("GetInt32")
    End Function

    Public Overridable Function GetBoolean(ByVal i As Int32) As Boolean Implements IDataReader.GetBoolean
      Throw New NotImplementedException("GetBoolean")
    End Function

    Public Overridable Function GetByte(ByVal i As Int32) As Byte Implements IDataReader.GetByte
      Throw New NotImplementedException("GetByte")
    End Function

    Public Overridable Function GetBytes(ByVal i As Int32, ByVal fieldOffset As Int64, ByVal buffer As Byte(), ByVal bufferoffset As Int32, ByVal length As Int32) As Int64 Implements IDataReader.GetBytes
      Throw New NotImplementedException("GetBytes")
    End Function

    Public Overridable Function GetChar(ByVal i As Int32) As Char Implements IDataReader.GetChar
      Throw New NotImplementedException("GetChar")
    End Function

    Public Overridable Function GetChars(ByVal i As Int32, ByVal fieldoffset As Int64, ByVal buffer As Char(), ByVal bufferoffset As Int32, ByVal length As Int32) As Int64 Implements IDataReader.GetChars
      Throw New NotImplementedException("GetChars")
    End Function

    Public Overridable Function GetData(ByVal i As Int32) As System.Data.IDataReader Implements System.Data.IDataReader.GetData
      Throw New NotImplementedException("GetData")
    End Function

    Public Overridable Function GetDateTime(ByVal i As Int32) As Date Implements IDataReader.GetDateTime
      Throw New NotImplementedException("GetDateTime")
    End Function

    Public Overridable Function GetDecimal(ByVal i As Int32) As Decimal Implements IDataReader.GetDecimal
      Throw New NotImplementedException("GetDecimal")
    End Function

    Public Overridable Function GetDouble(ByVal i As Int32) As Double Implements IDataReader.GetDouble
      Throw New NotImplementedException("GetDouble")
    End Function

    Public Overridable Function GetFloat(ByVal i As Int32) As Single Implements IDataReader.GetFloat
      Throw New NotImplementedException("GetFloat")
    End Function

    Public Overridable Function GetGuid(ByVal i As Int32) As System.Guid Implements IDataReader.GetGuid
      Throw New NotImplementedException("GetGuid")
    End Function

    Public Overridable Function GetInt16(ByVal i As Int32) As Short Implements IDataReader.GetInt16
      Throw New NotImplementedException("GetInt16")
    End Function

    Public Overridable Function GetInt64(ByVal i As Int32) As Long Implements IDataReader.GetInt64
      Throw New NotImplementedException("GetInt64")
    End Function

    Public Overridable Function GetString(ByVal i As Int32) As String Implements IDataReader.GetString
      Throw New NotImplementedException("GetString")
    End Function

    Public Overridable Function GetValues(ByVal values As Object()) As Integer Implements IDataReader.GetValues
      Throw New NotImplementedException("GetValues")
    End Function

#End Region

    ''' <summary>
    ''' Frees nothing; it only suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
      GC.SuppressFinalize(Me)
    End Sub

  End Class
End Namespace
