' Contract for producing a SQL connection string on demand.
Namespace Data.RowDataGateway
Public Interface IConnectionString
	Function BuildConnectionString() As String
End Interface
End Namespace
