' Internal contract creating an ISqlConnectionProvider from a connection string or from overrides.
Namespace Data.RowDataGateway
Friend Interface ISqlConnectionProviderFactory
	Function GetSqlConnectionProvider(connectionString As String) As ISqlConnectionProvider
	Function GetSqlConnectionProvider(override As SqlConnectionOverrides) As ISqlConnectionProvider
End Interface
End Namespace
