' Lazily created singleton that turns server, database and optional user names into Context
' objects. Every creation path funnels into the three-argument CreateDatabaseContext. That method
' wraps the names in SqlConnectionOverrides, asks the shared SqlConnectionProviderFactory for a
' matching ISqlConnectionProvider and hands the provider to a new Context. The named helpers only
' fix the database name.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
''' <summary>
''' Factory for creating contexts inline with the selected ISqlConnectionProvider.
''' This is the main class which should be utilized as a DI container.  ContextFactory.Instance
''' provides the singleton in several paths, or you can inject it.
''' </summary>
Public Class ContextFactory
	Implements IContextFactory

	''' <summary>
	''' Lazy(Of T) defaults to thread-safe one-time creation, so concurrent first reads of Instance
	''' still get a single factory, and the private constructor keeps it the only instance.
	''' </summary>
	Private Shared ReadOnly _instance As Lazy(Of ContextFactory) = New Lazy(Of ContextFactory)(Function() New ContextFactory())
	Private Sub New()

	End Sub

	Public Shared ReadOnly Property Instance() As IContextFactory
		Get
			Return _instance.Value
		End Get
	End Property

	Public Function CreateDatabaseContext(serverName As String, databaseName As String) As Context Implements IContextFactory.CreateDatabaseContext
		Return CreateDatabaseContext(serverName, databaseName, String.Empty)
	End Function

	Public Function CreateDatabaseContext(serverName As String, databaseName As String, userName As String) As Context Implements IContextFactory.CreateDatabaseContext
		' SqlConnectionOverrides takes the database first, then the server, then the user, the
		' reverse of this method's parameter order.
		Dim conStrOverride As SqlConnectionOverrides = New SqlConnectionOverrides(databaseName, serverName, userName)
		Dim cp As ISqlConnectionProvider = SqlConnectionProviderFactory.Instance.GetSqlConnectionProvider(conStrOverride)
		Return New Context(cp)
	End Function

	''' <summary>
	''' Private, so it is reachable only through IContextFactory. It passes empty server, database
	''' and user, leaving the choice of target to how the provider factory treats empty overrides.
	''' </summary>
	Private Function CreateEDDSContext() As Context Implements IContextFactory.CreateEDDSContext
		Return CreateDatabaseContext(String.Empty, String.Empty, String.Empty)
	End Function

	Private Function CreateEDDSContext(userName As String) As Context Implements IContextFactory.CreateEDDSContext
		Return CreateDatabaseContext(String.Empty, String.Empty, userName)
	End Function

	Public Function CreateMasterContext(serverName As String) As Context Implements IContextFactory.CreateMasterContext
		Return CreateDatabaseContext(serverName, "master")
	End Function

	Public Function CreateMetricsContext(serverName As String) As Context Implements IContextFactory.CreateMetricsContext
		Return CreateDatabaseContext(serverName, "EDDSMetrics")
	End Function

	Public Function CreateResourceContext(serverName As String) As Context Implements IContextFactory.CreateResourceContext
		Return CreateDatabaseContext(serverName, "EDDSResource")
	End Function

	Public Function CreateWorkspaceContext(serverName As String, artifactID As Integer) As Context Implements IContextFactory.CreateWorkspaceContext
		' A workspace database name is EDDS followed by the artifact ID, so artifactID 1015024
		' targets database EDDS1015024 on serverName.
		Dim databaseName As String = String.Format("EDDS{0}", artifactID)
		Return CreateDatabaseContext(serverName, databaseName)
	End Function

End Class
End Namespace
