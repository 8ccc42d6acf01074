' Contract resolving SqlConnectionInfo from a connection string or overrides, or without arguments
' for a default.
Namespace Data.RowDataGateway
Public Interface ISqlConnectionInfoFactory
	Function GetConnectionInfo(connectionString As String) As SqlConnectionInfo
	Function GetConnectionInfo(override As SqlConnectionOverrides) As SqlConnectionInfo
	Function GetConnectionInfo() As SqlConnectionInfo
	''' <summary>
	''' Notifies the factory that the connection string has changed.
	''' </summary>
	Sub OnConnectionStringUpdated()
End Interface
End Namespace
