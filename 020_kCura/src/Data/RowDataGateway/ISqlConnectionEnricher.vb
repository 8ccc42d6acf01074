' Contract that adjusts a SqlConnectionStringBuilder in place, optionally applying overrides.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
Friend Interface ISqlConnectionEnricher
	Sub EnsureConnectionString(connectionStringBuilder As SqlConnectionStringBuilder, Optional override As SqlConnectionOverrides = Nothing)
End Interface
End Namespace
