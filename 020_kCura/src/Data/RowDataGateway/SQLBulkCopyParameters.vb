' Holds the settings for one bulk copy. The timeout comes from Config, the batch size is 10000 and
' the options default to TableLock. Each constructor creates the mapping list, which callers fill
' through the read-only ColumnMappings reference.
Namespace Data.RowDataGateway
  Public Class SqlBulkCopyParameters
    Private _columnMappings As List(Of SqlClient.SqlBulkCopyColumnMapping)

    Public Sub New(ByVal destinationTableName As String)
      Me.New()
      ' Wraps the name in brackets, so Orders becomes [Orders]; the parameterless constructor
      ' leaves DestinationTableName unset.
      Me.DestinationTableName = String.Format("[{0}]", destinationTableName)
    End Sub

    Public Sub New()
      _columnMappings = New Generic.List(Of SqlClient.SqlBulkCopyColumnMapping)
    End Sub

    Public Property DestinationTableName As String
    Public Property Timeout As Integer = Config.LongRunningQueryTimeout
    Public Property BatchSize As Integer = 10000
    Public Property EnableStreaming As Boolean
    Public ReadOnly Property ColumnMappings As List(Of System.Data.SqlClient.SqlBulkCopyColumnMapping)
      Get
        Return _columnMappings
      End Get
    End Property
    Public Property Options As System.Data.SqlClient.SqlBulkCopyOptions = SqlClient.SqlBulkCopyOptions.TableLock
  End Class
End Namespace
