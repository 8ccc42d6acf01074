' Defines the abstract contract for a SQL Server data-access context: derived classes supply the
' connection, transaction and command execution behind every member, and the base class holds no
' state of its own. Callers reach or open a SqlConnection, can wrap work in BeginTransaction,
' CommitTransaction and RollbackTransaction, and run statements through overload families that
' differ in result shape and in whether parameters and a timeout are given. The result shapes are
' row count, DataTable, DataSet, reader, scalar, and a converted list or object. Asynchronous
' variants take a single QueryInformation instead of separate text, parameters and timeout. Only
' five members have bodies: one rollback overload delegates, two generic reader methods cast and
' forward, and two scalar overloads throw NotImplementedException unless overridden.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Tasks

Namespace Data.RowDataGateway
<Serializable>
Public MustInherit Class BaseContext
	''' <summary>
	''' Identity of the target the context is bound to; every derived class must report the
	''' database, the server name and whether it is the master database, and this contract exposes
	''' them read-only.
	''' </summary>
	Public MustOverride ReadOnly Property Database As String
	Public MustOverride ReadOnly Property ServerName As String
	Public MustOverride ReadOnly Property IsMasterDatabase As Boolean

#Region " Instance Methods "

	''' <summary>
	''' Created to abstract away data layer specific parameter classes.
	''' When creating data layer independent code, this makes it possible to create parameter
	''' classes in a database agnostic way. This will create an instance of <see cref="SqlParameter"/>
	''' for the default ADO.NET provider, and the <see cref="DbParameter"/> of the underlying provider for Dapper.
	''' </summary>
	''' <returns>An instance of <see cref="SqlParameter"/> for the default ADO.NET provider,
	''' and the <see cref="DbParameter"/> of the underlying provider for Dapper.</returns>
	Public MustOverride Function CreateDbParameter() As DbParameter

#Region " Connection Control "

	''' <summary>
	''' The connection can be fetched synchronously, asynchronously with or without a cancellation
	''' token, or through an overload whose flag says whether a closed connection should be opened
	''' before it is returned. GetTransaction exposes the context's SqlTransaction to callers
	''' building their own commands.
	''' </summary>
	Public MustOverride Function GetConnection() As SqlConnection
	Public MustOverride Function GetConnectionAsync() As Task(Of SqlConnection)
	Public MustOverride Function GetConnectionAsync(cancellationToken As CancellationToken) As Task(Of SqlConnection)
	Public MustOverride Function GetConnection(ByVal openConnectionIfClosed As Boolean) As SqlConnection
	Public MustOverride Function GetTransaction() As SqlTransaction

#Region " Transaction Control "

	''' <summary>
	''' Begin, commit and rollback are separate calls, so the caller owns the order: typically
	''' BeginTransaction, then the statements, then CommitTransaction, or RollbackTransaction from
	''' the failure path.
	''' </summary>
	Public MustOverride Sub BeginTransaction()
	Public MustOverride Function BeginTransactionAsync() As Task
	Public MustOverride Function BeginTransactionAsync(cancelToken As CancellationToken) As Task
	Public MustOverride Sub CommitTransaction()
	''' <summary>
	''' The default ignores originationException and performs the parameterless rollback. Derived
	''' classes can override it to use the exception, while callers can always pass the failure that
	''' triggered the rollback.
	''' </summary>
	Public Overridable Sub RollbackTransaction(originationException As Exception)
		RollbackTransaction()
	End Sub

	Public MustOverride Sub RollbackTransaction()

	''' <summary>
	''' Use Caution!!
	''' This releases control of the connection from this object and relenquishes control to the caller.
	''' This will cause problems if someone else expects ownership of the connection.
	''' </summary>
	Public MustOverride Sub ReleaseConnection()

#End Region

	''' <summary>
	''' Use Caution!!
	''' This will cancel any command in the context
	''' </summary>
	Public MustOverride Sub Cancel()

#End Region

#Region " CRUD Methods "

#Region " Save "

	''' <summary>
	''' Non-query overloads return the Int32 count reported by the derived implementation. The forms
	''' without timeoutValue leave the timeout choice to the derived class.
	''' </summary>
	Public MustOverride Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String) As Int32
	Public MustOverride Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String, ByVal timeoutValue As Int32) As Int32

	Public MustOverride Function ExecuteNonQuerySQLStatement(sqlStatement As String, parameters As IEnumerable(Of SqlParameter)) As Integer
	Public MustOverride Function ExecuteNonQuerySQLStatement(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Int32) As Integer
	Public MustOverride Function ExecuteNonQueryAsync(query As QueryInformation) As Task(Of Integer)

#End Region

#Region " Read "

#Region " ExecuteSqlStatementAsDataTable "

	''' <summary>
	''' Each DataTable overload adds a knob to the previous one: a timeout, then parameters, then
	''' both, then retryWithoutHashJoin, whose retry behaviour is defined entirely by the override.
	''' </summary>
	Public MustOverride Function ExecuteSqlStatementAsDataTable(sqlStatement As String) As DataTable
	Public MustOverride Function ExecuteSqlStatementAsDataTable(sqlStatement As String, timeout As Integer) As DataTable
	Public MustOverride Function ExecuteSqlStatementAsDataTable(sqlStatement As String, parameters As IEnumerable(Of SqlParameter)) As DataTable
	Public MustOverride Function ExecuteSqlStatementAsDataTable(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer) As DataTable
	Public MustOverride Function ExecuteSqlStatementAsDataTable(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer, retryWithoutHashJoin As Boolean) As DataTable
	Public MustOverride Function ExecuteQueryAsDataTableAsync(query As QueryInformation) As Task(Of DataTable)

#End Region

	''' <summary>
	''' Returns the copy typed as the abstract base, so callers can duplicate a context without
	''' knowing its concrete class; what state is carried over is up to the override.
	''' </summary>
	Public MustOverride Function Clone() As BaseContext

#Region "ExecuteSqlStatementAsDbDataReader"

	''' <summary>
	''' Unlike the other read families, these overloads take DbParameter rather than SqlParameter,
	''' which pairs them with CreateDbParameter for provider-neutral calling code.
	''' </summary>
	Public MustOverride Function ExecuteSqlStatementAsDbDataReader(sqlStatement As String) As DbDataReader
	Public MustOverride Function ExecuteSqlStatementAsDbDataReader(sqlStatement As String, timeoutValue As Int32) As DbDataReader
	Public MustOverride Function ExecuteSqlStatementAsDbDataReader(sqlStatement As String, parameters As IEnumerable(Of DbParameter)) As DbDataReader
	Public MustOverride Function ExecuteSqlStatementAsDbDataReader(sqlStatement As String, parameters As IEnumerable(Of DbParameter), timeoutValue As Integer) As DbDataReader

#End Region

#Region " ExecuteSqlStatementAsReader "

	Public MustOverride Function ExecuteQueryAsReaderAsync(query As QueryInformation) As Task(Of SqlDataReader)
#End Region

#Region " ExecuteSqlStatementAsScalar "

	''' <summary>
	''' Generic overloads return T, while the two non-generic overloads return Object. The
	''' IEnumerable overload accepts an untyped parameter sequence and defaults timeoutValue to -1,
	''' which is passed to the override unchanged.
	''' </summary>
	Public MustOverride Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String) As T
	Public MustOverride Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String, parameters As IEnumerable(Of SqlParameter)) As T
	Public MustOverride Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String, timeoutValue As Integer) As T
	Public MustOverride Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer) As T
	Public MustOverride Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String, ByVal ParamArray parameterCollection() As SqlParameter) As T
	Public MustOverride Function ExecuteSqlStatementAsScalar(sqlStatement As String, ByVal ParamArray parameterCollection() As SqlParameter) As Object
	Public MustOverride Function ExecuteSqlStatementAsScalar(sqlStatement As String, parameters As IEnumerable, Optional timeoutValue As Integer = -1) As Object
	Public MustOverride Function ExecuteQueryAsScalarAsync(Of T)(query As QueryInformation) As Task(Of T)
	''' <summary>
	''' The base version throws NotImplementedException, so a derived context that does not override
	''' it fails at run time rather than at compile time.
	''' </summary>
	Public Overridable Function ExecuteSqlStatementAsScalar(Of T)(sqlStatement As String, parameters As IEnumerable, throwCancelledException As Boolean, Optional timeoutValue As Integer = -1) As T
		Throw New NotImplementedException()
	End Function

	''' <summary>
	''' Non-generic counterpart of the overload above; it likewise throws NotImplementedException
	''' unless overridden.
	''' </summary>
	Public Overridable Function ExecuteSqlStatementAsScalar(sqlStatement As String, parameters As IEnumerable, throwCancelledException As Boolean, Optional timeoutValue As Integer = -1) As Object
		Throw New NotImplementedException()
	End Function

#End Region

	Public MustOverride Function ExecuteSqlStatementAsScalarWithInnerTransaction(sqlStatement As String, parameter As IEnumerable, Optional timeoutValue As Integer = -1) As Object
	Public MustOverride Function ExecuteSQLStatementGetSecondDataTable(sqlStatement As String, Optional ByVal timeoutValue As Integer = -1) As DataTable
	Public MustOverride Function ExecuteSQLStatementAsReader(sqlStatement As String, Optional timeoutValue As Integer = -1) As SqlDataReader
	''' <summary>
	''' Gets a SqlDataReader from ExecuteSQLStatementAsReader and casts it through Object to
	''' TDataReader. The cast succeeds only when TDataReader is SqlDataReader or a type it derives
	''' from or implements, such as DbDataReader or IDataReader; otherwise it throws
	''' InvalidCastException.
	''' </summary>
	Public Overridable Function ExecuteSqlStatementAsTReader(Of TDataReader As IDataReader)(sqlStatement As String, Optional ByVal timeoutValue As Integer = -1) As TDataReader
		Return CType(CObj(ExecuteSQLStatementAsReader(sqlStatement, timeoutValue)), TDataReader)
	End Function
	Public MustOverride Function ExecuteSQLStatementAsReader(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), Optional timeoutValue As Integer = -1) As SqlDataReader
	''' <summary>
	''' Parameterized form of the cast above, forwarding parameters and timeoutValue unchanged to
	''' the SqlParameter reader overload.
	''' </summary>
	Public Overridable Function ExecuteSqlStatementAsTReader(Of TDataReader As IDataReader)(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), Optional ByVal timeoutValue As Integer = -1) As TDataReader
		Return CType(CObj(ExecuteSQLStatementAsReader(sqlStatement, parameters, timeoutValue)), TDataReader)
	End Function
	Public MustOverride Function ExecuteProcedureAsReader(procedureName As String, parameters As IEnumerable(Of SqlParameter), Optional timeoutValue As Integer = -1) As SqlDataReader
	Public MustOverride Function ExecuteProcedureNonQuery(procedureName As String, parameters As IEnumerable(Of SqlParameter), Optional timeoutValue As Integer = -1) As Integer
	Public MustOverride Function ExecuteParameterizedSQLStatementAsReader(sqlStatement As String, parameters As IEnumerable, Optional timeoutValue As Integer = -1, Optional sequentialAccess As Boolean = False) As SqlDataReader

#Region " Methods that return SqlCacheDependencies "

	''' <summary>
	''' DataSet overloads follow the same statement, parameters and timeout pattern as the DataTable
	''' family, returning a DataSet instead.
	''' </summary>
	Public MustOverride Function ExecuteSqlStatementAsDataSet(statement As String) As DataSet
	Public MustOverride Function ExecuteSqlStatementAsDataSet(statement As String, parameters As IEnumerable(Of SqlParameter)) As DataSet
	Public MustOverride Function ExecuteSqlStatementAsDataSet(statement As String, timeoutValue As Int32) As DataSet
	Public MustOverride Function ExecuteSqlStatementAsDataSet(sqlStatement As String, parameters As IEnumerable(Of SqlParameter), timeoutValue As Int32) As DataSet

#End Region

	''' <summary>
	''' Bulk copy takes its rows from either an IDataReader or a DataTable, with its settings
	''' bundled in SqlBulkCopyParameters; only the async forms take a cancellation token.
	''' </summary>
	Public MustOverride Sub ExecuteBulkCopy(ByVal dataReader As IDataReader, ByVal bulkCopyParameters As SqlBulkCopyParameters)
	Public MustOverride Function ExecuteBulkCopyAsync(dataReader As IDataReader, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task
	Public MustOverride Sub ExecuteBulkCopy(dataTable As DataTable, bulkCopyParameters As SqlBulkCopyParameters)
	Public MustOverride Function ExecuteBulkCopyAsync(dataTable As DataTable, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task

#End Region

#End Region

	''' <summary>
	''' Converters receive a SqlDataReader, so the caller supplies the mapping from a row to T while
	''' command execution stays in the derived class.
	''' </summary>
	Public MustOverride Function ExecuteSqlStatementAsList(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T)) As List(Of T)
	Public MustOverride Function ExecuteSqlStatementAsList(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), timeoutValue As Integer) As List(Of T)
	Public MustOverride Function ExecuteSqlStatementAsList(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), parameters As IEnumerable(Of SqlParameter)) As List(Of T)
	Public MustOverride Function ExecuteSqlStatementAsList(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer) As List(Of T)

	Public MustOverride Function ExecuteSqlStatementAsObject(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T)) As T
	Public MustOverride Function ExecuteSqlStatementAsObject(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), timeoutValue As Integer) As T
	Public MustOverride Function ExecuteSqlStatementAsObject(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), parameters As IEnumerable(Of SqlParameter)) As T
	Public MustOverride Function ExecuteSqlStatementAsObject(Of T)(sqlStatement As String, converter As Func(Of SqlDataReader, T), parameters As IEnumerable(Of SqlParameter), timeoutValue As Integer) As T
	''' <summary>
	''' Async converters come in two shapes: one receives only an IDataReader, and the other also
	''' receives a CancellationToken so the caller's mapping code can observe cancellation.
	''' </summary>
	Public MustOverride Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of T)
	Public MustOverride Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of T)
	Public MustOverride Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of List(Of T))
	Public MustOverride Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of List(Of T))
#End Region

End Class
End Namespace
