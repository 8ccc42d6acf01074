' Creates new SqlConnections for one SqlConnectionInfo and exposes its server and database names.
' When built with useServerConnections, callers may get a connection string without the database,
' and ChangeDatabase signals that a database still has to be selected.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
  <Serializable()> _
    Public Class SqlConnectionProvider
    Implements ISqlConnectionProvider

    Friend Sub New(ByVal serverInfo As SqlConnectionInfo,
                   ByVal useServerConnections As Boolean)
      If serverInfo Is Nothing Then
        ' Rejected at once, so the properties and GetConnection never read a null.
        Throw New ArgumentNullException("serverInfo")
      End If
      Me._serverInfo = serverInfo
      Me._useServerConnections = useServerConnections
    End Sub

    Public ReadOnly Property DatabaseName As String Implements ISqlConnectionProvider.DatabaseName
      Get
        Return Me._serverInfo.Database
      End Get
    End Property

    Public ReadOnly Property ServerName As String Implements ISqlConnectionProvider.ServerName
      Get
        Return Me._serverInfo.Server
      End Get
    End Property

    Public ReadOnly Property ChangeDatabase As Boolean Implements ISqlConnectionProvider.ChangeDatabase
      Get
        ' True only for server connections with a non-blank database name; with
        ' useServerConnections False it is always False.
        Return (Me._useServerConnections AndAlso Not String.IsNullOrWhiteSpace(Me._serverInfo.Database))
      End Get
    End Property

    Public Function GetConnection(includeIntitialCatalog As Boolean) As SqlClient.SqlConnection Implements ISqlConnectionProvider.GetConnection
      Dim scsb As String = Me._serverInfo.FullConnectionString
      ' Only useServerConnections True with includeIntitialCatalog False gives
      ' ServerOnlyConnectionString; every other pair keeps FullConnectionString.
      If (Me._useServerConnections AndAlso Not includeIntitialCatalog) Then
        scsb = Me._serverInfo.ServerOnlyConnectionString
      End If
      Return New SqlConnection(scsb)
    End Function

#Region " Member Variables "

    Private _serverInfo As SqlConnectionInfo
    Private _useServerConnections As Boolean

#End Region

  End Class
End Namespace
