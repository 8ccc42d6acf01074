Namespace Data.RowDataGateway
	''' <summary>
	''' Creates a Context for a named database; ContextFactory.Instance is the implementation.
	''' </summary>
	Public Interface IContextFactory
		''' <summary>
		''' The overloads with userName take the same inputs plus that name. CreateWorkspaceContext
		''' picks the workspace by artifact ID instead of by a database name.
		''' </summary>
		Function CreateDatabaseContext(serverName As String, databaseName As String) As Context
		Function CreateDatabaseContext(serverName As String, databaseName As String, userName As String) As Context
		Function CreateEDDSContext() As Context
		Function CreateEDDSContext(userName As String) As Context
		Function CreateMasterContext(serverName As String) As Context
		Function CreateMetricsContext(serverName As String) As Context
		Function CreateResourceContext(serverName As String) As Context
		Function CreateWorkspaceContext(serverName As String, artifactID As Integer) As Context
	End Interface
End Namespace
