' Contract for a single SQL Server database context that runs queries asynchronously over a
' connection and an optional transaction. Callers get a connection, optionally begin a
' transaction, run the Execute methods, then commit or roll back. They finish by calling
' ReleaseConnection. The read-only Database, ServerName and IsMasterDatabase properties describe
' the target, and Clone returns another context of the same interface. Each query is passed as a
' QueryInformation object. Typed results come back through caller-supplied converters that read an
' IDataReader.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Data.SqlClient
Imports System.Data

Namespace Data.RowDataGateway.Async
Public Interface IAsyncContext

	ReadOnly Property Database As String

	ReadOnly Property IsMasterDatabase As Boolean

	ReadOnly Property ServerName As String

	''' <summary>
	''' Settable, unlike the other properties, so callers can decide per context whether a closed
	''' connection should be reopened.
	''' </summary>
	Property OpenConnectionIfClosed As Boolean

	Function GetConnectionState() As ConnectionState

	Function Clone() As IAsyncContext

	Function GetConnectionAsync() As Task(Of SqlConnection)

	Function GetConnectionAsync(cancellationToken As CancellationToken) As Task(Of SqlConnection)

	Function GetTransaction() As SqlTransaction

	''' <summary>
	''' Paired with exactly one CommitTransaction or RollbackTransaction, and GetTransaction exposes
	''' the active SqlTransaction.
	''' </summary>
	Function BeginTransactionAsync() As Task

	Function BeginTransactionAsync(cancelToken As CancellationToken) As Task

	Sub CommitTransaction()

	Sub RollbackTransaction()

	Sub ReleaseConnection()

#Region " Execute SQL "
	Function ExecuteNonQueryAsync(query As QueryInformation) As Task(Of Integer)

	Function ExecuteQueryAsDataTableAsync(query As QueryInformation) As Task(Of DataTable)

	Function ExecuteQueryAsScalarAsync(Of T)(query As QueryInformation) As Task(Of T)

	''' <summary>
	''' The converter overloads differ only in whether the converter also receives a
	''' CancellationToken.
	''' </summary>
	Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of T)

	Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of T)

	Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of List(Of T))

	Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of List(Of T))

	''' <summary>
	''' Both bulk-copy overloads take a CancellationToken and differ only in their source, a
	''' streaming IDataReader or an in-memory DataTable.
	''' </summary>
	Function ExecuteBulkCopyAsync(dataReader As IDataReader, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task

	Function ExecuteBulkCopyAsync(dataTable As DataTable, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task

#End Region

End Interface
End Namespace
