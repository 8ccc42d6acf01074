' Wraps one SqlConnection, and at most one SqlTransaction on it, behind asynchronous non-query,
' DataTable, reader, scalar, list and bulk-copy methods. Each execute method creates a
' SqlExecutionLogger, gets the connection through a retry policy, and builds a SqlCommand that
' joins the current transaction. It then runs that command through a second retry policy and wraps
' any failure in ExecuteSQLStatementFailedException. All calls on an instance share the
' connection, and ReleaseConnection closes it after a call only when no transaction is open. To
' make several statements one unit, call BeginTransactionAsync first and CommitTransaction or
' RollbackTransaction last; readers keep the connection open until the caller closes them.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Threading
Imports Relativity.Logging
Imports kCura.Data.RowDataGateway.Logging

Namespace Data.RowDataGateway.Async

	''' <summary>
	''' Only the fields not marked NonSerialized travel with a serialized copy; the connection,
	''' transaction, connection string and log gateway are excluded.
	''' </summary>
	<Serializable>
	Public Class AsyncContext
		Implements IAsyncContext

#Region "Members"

		''' <summary>
		''' The single connection every method of this instance uses; each constructor creates it
		''' closed, and GetConnectionAsync or BeginTransactionAsync opens it.
		''' </summary>
		<NonSerialized()> Private _connection As SqlConnection
		''' <summary>
		''' Set only between BeginTransactionAsync and CommitTransaction or RollbackTransaction. Its
		''' presence decides whether connections are closed after each call and whether deadlock and
		''' timeout retries are registered.
		''' </summary>
		<NonSerialized()> Private _transaction As SqlTransaction
		''' <summary>
		''' Kept so Clone can build an independent context to the same server and database.
		''' </summary>
		<NonSerialized()> Private _connString As String

		''' <summary>
		''' Shared by all instances and set at most once, through InitializeLogProvider.
		''' </summary>
		Private Shared _logProvider As Func(Of ILogGateway)
		<NonSerialized>
		Private _logGateway As ILogGateway = If(_logProvider Is Nothing, Nothing, _logProvider.Invoke)

        ''' <summary>
        ''' The first non-null provider wins. Returns True only when the provider is stored, and
        ''' False for a null provider or when one is already set, which leaves the existing provider
        ''' in place.
        ''' </summary>
        Public Overloads Shared Function InitializeLogProvider(provider As Func(Of ILogGateway)) As Boolean

            Dim result As Boolean = False

            If Not provider Is Nothing AndAlso _logProvider Is Nothing Then
                _logProvider = provider
                result = True
            End If

            Return result

        End Function

        ''' <summary>
        ''' Lets a caller replace the gateway taken from the shared provider; LogQueryStart hands
        ''' this value to the SqlExecutionLogger.
        ''' </summary>
        Public Property LogGateway As ILogGateway
            Get
                Return _logGateway
            End Get
            Set
                _logGateway = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True, so GetConnectionAsync opens the connection unless a caller turns this
        ''' off.
        ''' </summary>
        Private _OpenConnectionIfClosed As Boolean = True

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Uses the connection string from Config as it is, while the other constructors pass
        ''' theirs through EnsureAppNameInConnectionString.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _connString = Config.ConnectionString
            _connection = New SqlConnection(_connString)
        End Sub

        ''' <summary>
        ''' Delegates to the four-argument constructor, so the connection uses SQL login credentials
        ''' with the database as initial catalog.
        ''' </summary>
        Public Sub New(connectionData As ConnectionData)
            Me.New(connectionData.Server, connectionData.Database, connectionData.Username, connectionData.Password)
        End Sub

        ''' <summary>
        ''' The supplied string is passed through EnsureAppNameInConnectionString before it is
        ''' stored and used.
        ''' </summary>
        Public Sub New(connectionString As String)
            MyBase.New()
            _connString = kCura.Config.Config.EnsureAppNameInConnectionString(connectionString)
            _connection = New SqlConnection(_connString)
        End Sub

        ''' <summary>
        ''' With no initial catalog, the session opens in the login's default database, which
        ''' Database reports once the connection is open.
        ''' </summary>
        Public Sub New(server As String, login As String, password As String)
            MyBase.New()
            ' persist security info=False keeps the password out of the connection's
            ' ConnectionString property after it has been opened.
            Dim connString As String = String.Format("data source={0};persist security info=False;user id={1};password={2}; workstation id=localhost;packet size=4096;connect timeout=30;", server, login, password)
			connString = kCura.Config.Config.EnsureAppNameInConnectionString(connString)
			_connection = New SqlConnection(connString)
			_connString = connString
		End Sub

        ''' <summary>
        ''' Same as the three-argument form plus an initial catalog, so Database reports the given
        ''' name even before the connection is opened.
        ''' </summary>
        Public Sub New(server As String, database As String, login As String, password As String)
            MyBase.New()
            Dim connString As String = String.Format("data source={0};initial catalog={1};persist security info=False;user id={2};password={3}; workstation id=localhost;packet size=4096;connect timeout=30;", server, database, login, password)
			connString = kCura.Config.Config.EnsureAppNameInConnectionString(connString)
			_connection = New SqlConnection(connString)
			_connString = connString
		End Sub

        ''' <summary>
        ''' The copy shares no connection or transaction with this instance. Its
        ''' OpenConnectionIfClosed is back at True, and its log gateway comes from the shared
        ''' provider.
        ''' </summary>
        Public Function Clone() As IAsyncContext Implements IAsyncContext.Clone
            Return New AsyncContext(_connString)
        End Function

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Read from the connection: before opening it is the initial catalog from the string, and
        ''' afterwards the database the session is in.
        ''' </summary>
        Public ReadOnly Property Database() As String Implements IAsyncContext.Database
            Get
                Return _connection.Database
            End Get
        End Property

        Public ReadOnly Property ServerName() As String Implements IAsyncContext.ServerName
            Get
                Return _connection.DataSource
            End Get
        End Property

        ''' <summary>
        ''' Compares against one fixed database name, ignoring case under the current culture.
        ''' </summary>
        Public ReadOnly Property IsMasterDatabase As Boolean Implements IAsyncContext.IsMasterDatabase
            Get
                Return Me.Database.Equals("EDDS", StringComparison.CurrentCultureIgnoreCase)
            End Get
        End Property

        Public Property OpenConnectionIfClosed As Boolean Implements IAsyncContext.OpenConnectionIfClosed
            Get
                Return _OpenConnectionIfClosed
            End Get
            Set(value As Boolean)
                _OpenConnectionIfClosed = value
            End Set
        End Property

#End Region

#Region " Public Methods "

        Public Function GetConnectionState() As ConnectionState Implements IAsyncContext.GetConnectionState
            Return _connection.State
        End Function

        Public Function GetTransaction() As SqlTransaction Implements IAsyncContext.GetTransaction
            Return _transaction
        End Function

        ''' <summary>
        ''' Precondition: BeginTransactionAsync must have run, otherwise _transaction is Nothing and
        ''' the call throws. Clearing the field before closing returns the context to per-call
        ''' connection release.
        ''' </summary>
        Public Sub CommitTransaction() Implements IAsyncContext.CommitTransaction
            _transaction.Commit()
            _transaction = Nothing
            _connection.Close()
        End Sub

        ''' <summary>
        ''' Best effort: errors from Rollback and Close are swallowed. The field is cleared in
        ''' Finally, so the context always leaves transaction mode, even when the rollback fails or
        ''' there was no transaction.
        ''' </summary>
        Public Sub RollbackTransaction() Implements IAsyncContext.RollbackTransaction
            Try
                _transaction.Rollback()
            Catch
            Finally
                _transaction = Nothing
            End Try
            Try
                _connection.Close()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Called from the Finally of most execute methods. Inside a transaction it does nothing,
        ''' because closing the connection would roll back the pending work.
        ''' </summary>
        Public Sub ReleaseConnection() Implements IAsyncContext.ReleaseConnection
            If _transaction Is Nothing Then
                _connection.Close()
            End If
        End Sub

#End Region

#Region "Private Properties"

        ''' <summary>
        ''' Deadlock and timeout retries are registered only when no transaction is open. Re-running
        ''' just the failed statement cannot restore a transaction that SQL Server has rolled back,
        ''' as it does for a deadlock victim.
        ''' </summary>
        Private ReadOnly Property CanRetryQuery As Boolean
            Get
                Return GetTransaction() Is Nothing
            End Get
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Database and ServerName are read at this moment, so for a connection not yet opened they
        ''' come from the connection string.
        ''' </summary>
        Private Function LogQueryStart(query As QueryInformation) As SqlExecutionLogger
            Dim databaseName As String = Me.Database
            Dim serverName As String = Me.ServerName

            Return SqlExecutionLogger.InitializeForStatement(LogGateway, databaseName, serverName, query.Statement, query, query.TimeOut)
        End Function

        ''' <summary>
        ''' The last argument tells the logger whether the failure was an InvalidOperationException.
        ''' </summary>
        Private Sub LogUnknownFailureEvent(ex As System.Exception, logger As SqlExecutionLogger, query As QueryInformation)
            Dim databaseName As String = Me.Database
            Dim serverName As String = Me.ServerName
            logger.LogUnknownFailureEvent(ex, databaseName, serverName, query.Statement, query, query.TimeOut, TypeOf ex Is InvalidOperationException)
        End Sub

        ''' <summary>
        ''' Used inside the DataTable retry policy, so each attempt fills a fresh table and a
        ''' partial fill from a failed attempt is never returned.
        ''' </summary>
        Private Function FillDataTable(dataAdapter As SqlDataAdapter) As DataTable

            Dim table As New DataTable()
            dataAdapter.Fill(table)
            Return table

        End Function

        ''' <summary>
        ''' Outside a transaction, CloseConnection makes closing the reader also close the shared
        ''' connection, which replaces ReleaseConnection on success. Inside a transaction, Default
        ''' keeps the connection open for later statements.
        ''' </summary>
        Private Function CalculateCommandBehaviorForReader(command As IDbCommand) As CommandBehavior

            Dim behavior As CommandBehavior = CommandBehavior.CloseConnection
            If command.Transaction IsNot Nothing Then
                Return CommandBehavior.[Default]
            End If

            Return behavior

        End Function

        ''' <summary>
        ''' Hashes the server name followed by the database name; for example, server "sql1" and
        ''' database "Work" hash the string "sql1Work". Credentials and transaction state play no
        ''' part.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return (ServerName & Database).GetHashCode
        End Function

        ''' <summary>
        ''' Equality is decided by matching hash codes alone, so two contexts on the same server and
        ''' database are equal even if their logins or transactions differ.
        ''' </summary>
        Public Overrides Function Equals(db As Object) As Boolean
            Return db IsNot Nothing AndAlso db.GetHashCode = GetHashCode
        End Function

#End Region

#Region "Connection Management"

        ''' <summary>
        ''' An asynchronous method for returning a connection to the database. The returned connection will be open or closed
        ''' based on the value of the OpenConnectionIfClosed property.
        ''' </summary>
        ''' <returns>A task with the state of the underlying connection object.</returns>
        Public Function GetConnectionAsync() As Task(Of SqlConnection) Implements IAsyncContext.GetConnectionAsync
            Return GetConnectionAsync(CancellationToken.None)
        End Function

        ''' <summary>
        ''' A broken connection cannot be opened again directly, so it is closed first. Example:
        ''' Broken, then Close gives Closed, then OpenAsync gives Open. With OpenConnectionIfClosed
        ''' set to False, the connection is returned in whatever state it is in.
        ''' </summary>
        Public Async Function GetConnectionAsync(cancellationToken As CancellationToken) As Task(Of SqlConnection) Implements IAsyncContext.GetConnectionAsync
            If OpenConnectionIfClosed Then
                If _connection.State = ConnectionState.Broken Then
                    _connection.Close()
                End If

                If _connection.State = ConnectionState.Closed Then
                    Await _connection.OpenAsync(cancellationToken)
                End If
            End If

            Return _connection
        End Function

        ''' <summary>
        ''' This method handles retries when opening a connection asynchronously. It will re-run the GetConnectionAsync calls
        ''' when there are timeouts or Azure Sql transient errors.
        ''' </summary>
        ''' <param name="logger">The SqlExecutionLogger for reporting these errors to the log.</param>
        ''' <param name="cancellationToken">A CancellationToken for canceling the underlying query call.</param>
        ''' <returns>A task with the state of the underlying connection object.</returns>
        Private Async Function GetConnectionWithRetriesAsync(logger As SqlExecutionLogger, cancellationToken As CancellationToken) As Task(Of SqlConnection)
            ' The policy around opening gets only the connect-timeout and Azure SQL
            ' transient-error options; the deadlock and timeout options are applied only to the
            ' statements themselves.
            Dim policy As New AsyncQueryRetryPolicy(Of SqlConnection)(Async Function() Await GetConnectionAsync(cancellationToken), cancellationToken, logger)
            policy.RetryOnConnectTimeout()
            policy.RetryOnAzureSqlTransientError()
            Dim connection As SqlConnection = Await policy.RunQuery

            Return connection
        End Function

#End Region

#Region "Transaction Management"

        Public Function BeginTransactionAsync() As Task Implements IAsyncContext.BeginTransactionAsync
            Return BeginTransactionAsync(CancellationToken.None)
        End Function

        Public Async Function BeginTransactionAsync(cancelToken As CancellationToken) As Task Implements IAsyncContext.BeginTransactionAsync
            ' Precondition: the connection must be closed, since OpenAsync on an already open
            ' connection throws InvalidOperationException. After this, the connection stays open
            ' until commit or rollback.
            Await _connection.OpenAsync(cancelToken)
            ' From here on, every command this context builds joins this transaction, and
            ' ReleaseConnection leaves the connection open.
            _transaction = _connection.BeginTransaction
        End Function

#End Region

#Region "ExecuteNonQuery"

        Public Async Function ExecuteNonQueryAsync(query As QueryInformation) As Task(Of Integer) Implements IAsyncContext.ExecuteNonQueryAsync
            ' The logger exists before the connection is fetched, so connection retries are
            ' reported through it. It is disposed only after the Finally has released the
            ' connection.
            Using logger As SqlExecutionLogger = LogQueryStart(query)

                Try

                    Dim oConnection As SqlConnection = Await _
                      Me.GetConnectionWithRetriesAsync(logger, query.CancellationToken)

                    Dim cmd As SqlCommand = oConnection.CreateCommand

                    ' Nothing when no transaction is open; otherwise it is the transaction begun
                    ' on this same connection, which SqlCommand requires.
                    cmd.Transaction = Me.GetTransaction()
                    ' Parameters come from enumerating the QueryInformation itself.
                    For Each oParam As SqlParameter In query
                        cmd.Parameters.Add(oParam)
                    Next
                    cmd.CommandText = query.Statement
                    If query.ExecuteAsStroedProcedure Then cmd.CommandType = CommandType.StoredProcedure
                    ' The requested timeout goes through SanitizeCommandTimeout instead of being
                    ' used as is.
                    cmd.CommandTimeout = Config.SanitizeCommandTimeout(query.TimeOut)

                    ' The lambda closes over the same cmd, so each retry runs the identical
                    ' command with its parameters and current text.
                    Dim policy As New AsyncQueryRetryPolicy(Of Integer)(Function() cmd.ExecuteNonQueryAsync(query.CancellationToken), query.CancellationToken, logger)
                    policy.RetryOnConnectTimeout()
                    policy.RetryOnAzureSqlTransientError()
                    If CanRetryQuery Then
                        policy.RetryOnDeadlock()
                        policy.RetryOnTimeout()
                    End If
                    If query.RetryWithoutHashJoin Then
                        ' The replacement function rewrites cmd.CommandText. After this fallback
                        ' has run, any later attempt also uses the text without the hint.
                        policy.RetryWithoutHashJoin(query.Statement,
                                                    Function(updatedText As String)
                                                        cmd.CommandText = updatedText
                                                        Return cmd.ExecuteNonQueryAsync(query.CancellationToken)
                                                    End Function)
                    End If

                    Dim affectedRows As Integer = Await policy.RunQuery()

                    Return affectedRows
                Catch ex As System.Exception
                    ' Every failure, including one the retry policy gave up on, is logged and
                    ' rethrown wrapped together with the statement and the query.
                    LogUnknownFailureEvent(ex, logger, query)
                    Throw New ExecuteSQLStatementFailedException(ex, query.Statement, query)
                Finally
                    ' Runs on both success and failure, and closes the connection unless a
                    ' transaction is open.
                    ReleaseConnection()
                End Try
            End Using

        End Function

#End Region

#Region "ExecuteQuery"

        Public Async Function ExecuteQueryAsDataTableAsync(query As QueryInformation) As Task(Of DataTable) Implements IAsyncContext.ExecuteQueryAsDataTableAsync
            Using logger As SqlExecutionLogger = LogQueryStart(query)
                Try

                    Dim connection As SqlConnection = Await _
                      Me.GetConnectionWithRetriesAsync(logger, query.CancellationToken)

                    Dim cmd As SqlCommand = connection.CreateCommand()

                    Dim da As SqlDataAdapter

                    cmd.Transaction = Me.GetTransaction()

                    For Each param As SqlParameter In query
                        cmd.Parameters.Add(param)
                    Next
                    cmd.CommandText = query.Statement
                    If query.ExecuteAsStroedProcedure Then cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Config.SanitizeCommandTimeout(query.TimeOut)

                    ' Unlike the other execute methods, this uses the synchronous QueryRetryPolicy
                    ' with no token. The Fill blocks the calling thread, and
                    ' query.CancellationToken only applies while the connection is being opened.
                    Dim policy As New QueryRetryPolicy(Of DataTable)(
                        Function()
                            ' A new adapter is built over the same cmd on each attempt.
                            da = New SqlDataAdapter(cmd)
                            Return FillDataTable(da)
                        End Function, logger)
                    policy.RetryOnConnectTimeout()
                    policy.RetryOnAzureSqlTransientError()
                    If CanRetryQuery Then
                        policy.RetryOnDeadlock()
                        policy.RetryOnTimeout()
                    End If
                    If query.RetryWithoutHashJoin Then
                        policy.RetryWithoutHashJoin(query.Statement,
                                                    Function(updatedText As String)
                                                        ' The supplied text has the hash join hint removed.
                                                        cmd.CommandText = updatedText
                                                        da = New SqlDataAdapter(cmd)
                                                        Return FillDataTable(da)
                                                    End Function)
                    End If
                    Dim dataTable As DataTable = policy.RunQuery
                    Return dataTable

                Catch ex As System.Exception
                    LogUnknownFailureEvent(ex, logger, query)
                    Throw New ExecuteSQLStatementFailedException(ex, query.Statement, query)
                Finally
                    ReleaseConnection()
                End Try
            End Using

        End Function

        ''' <summary>
        ''' There is no Finally releasing the connection, because the returned reader still needs
        ''' it. On success, the caller must close the reader, which outside a transaction also
        ''' closes the connection through CloseConnection.
        ''' </summary>
        Public Async Function ExecuteQueryAsReaderAsync(query As QueryInformation) As Task(Of SqlDataReader)

            Using logger As SqlExecutionLogger = LogQueryStart(query)

                Try

                    Dim oConnection As SqlConnection = Await _
                      Me.GetConnectionWithRetriesAsync(logger, query.CancellationToken)

                    Dim cmd As SqlCommand = oConnection.CreateCommand()

                    cmd.Transaction = Me.GetTransaction()
                    For Each oParam As SqlParameter In query
                        cmd.Parameters.Add(oParam)
                    Next

                    cmd.CommandText = query.Statement
                    If query.ExecuteAsStroedProcedure Then cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Config.SanitizeCommandTimeout(query.TimeOut)

                    Dim behavior As CommandBehavior = CalculateCommandBehaviorForReader(cmd)

                    Dim policy As New AsyncQueryRetryPolicy(Of SqlDataReader)(Function() cmd.ExecuteReaderAsync(behavior,
                                                                       query.CancellationToken), query.CancellationToken, logger)
                    ' Readers get only the connect-timeout and Azure SQL transient-error retries,
                    ' whether or not a transaction is open.
                    policy.RetryOnConnectTimeout()
                    policy.RetryOnAzureSqlTransientError()
                    ' After a failed attempt the connection is released, so it is not left open
                    ' with no reader to close it; inside a transaction this does nothing.
                    policy.OnAnyException(Sub() ReleaseConnection())
                    Dim reader As SqlDataReader = Await policy.RunQuery

                    Return reader

                Catch ex As System.Exception
                    LogUnknownFailureEvent(ex, logger, query)
                    Throw New ExecuteSQLStatementFailedException(ex, query.Statement, query)
                End Try
            End Using

        End Function

        ''' <summary>
        ''' The raw result is converted to T only after the connection has been released and the
        ''' logger disposed.
        ''' </summary>
        Public Async Function ExecuteQueryAsScalarAsync(Of T)(query As QueryInformation) As Task(Of T) Implements IAsyncContext.ExecuteQueryAsScalarAsync

            Dim o As Object

            Using logger As SqlExecutionLogger = LogQueryStart(query)
                Try

                    Dim oConnection As SqlConnection = Await _
                      Me.GetConnectionWithRetriesAsync(logger, query.CancellationToken)

                    Dim cmd As SqlCommand = oConnection.CreateCommand
                    cmd.Transaction = Me.GetTransaction()

                    For Each oParam As SqlParameter In query
                        cmd.Parameters.Add(oParam)
                    Next

                    cmd.CommandText = query.Statement
                    If query.ExecuteAsStroedProcedure Then cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Config.SanitizeCommandTimeout(query.TimeOut)

                    Dim policy As New AsyncQueryRetryPolicy(Of Object)(Function() cmd.ExecuteScalarAsync(query.CancellationToken), query.CancellationToken, logger)
                    policy.RetryOnConnectTimeout()
                    policy.RetryOnAzureSqlTransientError()
                    If query.RetryWithoutHashJoin Then
                        policy.RetryWithoutHashJoin(query.Statement,
                                                    Function(updatedText As String)
                                                        cmd.CommandText = updatedText
                                                        Return cmd.ExecuteScalarAsync(query.CancellationToken)
                                                    End Function)
                    End If
                    o = Await policy.RunQuery

                Catch ex As System.Exception
                    LogUnknownFailureEvent(ex, logger, query)
                    Throw New ExecuteSQLStatementFailedException(ex, query.Statement, query)
                Finally
                    ReleaseConnection()
                End Try
            End Using

            ' CType follows VB rules: a query with no rows yields Nothing, which becomes the
            ' default of T, for example 0 for Integer. A DBNull result cannot become a value type
            ' and throws here, outside the wrapping Catch.
            Return CType(o, T)

        End Function

        ''' <summary>
        ''' Converts each row in turn and returns only the last result; with no rows, or a null
        ''' reader, the result is the default of T. A failure inside ExecuteQueryAsReaderAsync is
        ''' logged there and again here, and arrives wrapped twice.
        ''' </summary>
        Public Async Function ExecuteQueryWithConverterAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, T)) As Task(Of T)

            Using logger As SqlExecutionLogger = LogQueryStart(query)
                Try

                    Dim reader As SqlDataReader = Await ExecuteQueryAsReaderAsync(query)

                    Dim instance As T

                    ' Disposing the reader closes it, and outside a transaction this also closes
                    ' the connection, so the later ReleaseConnection has nothing left to close.
                    Using reader
                        If Not reader Is Nothing Then
                            Do While reader.Read
                                instance = converter.Invoke(reader)
                            Loop
                        End If
                    End Using
                    Return instance
                Catch ex As System.Exception
                    LogUnknownFailureEvent(ex, logger, query)
                    Throw New ExecuteSQLStatementFailedException("SQL Statement Failed:" & Environment.NewLine & query.Statement, ex)
                Finally
                    ReleaseConnection()
                End Try
            End Using

        End Function

        Public Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of T) Implements IAsyncContext.ExecuteQueryAsObjectAsync
            ' Adapts a converter that takes no token; the token supplied by the inner overload is
            ' ignored.
            Return ExecuteQueryAsObjectAsync(query, Function(reader As IDataReader, token As CancellationToken) converter(reader))
        End Function

        ''' <summary>
        ''' Only the first row is converted; with no rows the result is the default of T.
        ''' </summary>
        Public Async Function ExecuteQueryAsObjectAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of T) Implements IAsyncContext.ExecuteQueryAsObjectAsync
            ' Passes the reader factory, ReleaseConnection as cleanup, and a row limit of 1.
            ' FirstOrDefault yields the default of T when the list comes back empty.
            Return (Await ReadQueryAsListAsync(query, AddressOf ExecuteQueryAsReaderAsync, AddressOf ReleaseConnection, converter, 1)).FirstOrDefault()
        End Function

        Public Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, Task(Of T))) As Task(Of List(Of T)) Implements IAsyncContext.ExecuteQueryAsListAsync
            Return ExecuteQueryAsListAsync(query, Function(reader As IDataReader, token As CancellationToken) converter(reader))
        End Function

        Public Function ExecuteQueryAsListAsync(Of T)(query As QueryInformation, converter As Func(Of IDataReader, CancellationToken, Task(Of T))) As Task(Of List(Of T)) Implements IAsyncContext.ExecuteQueryAsListAsync
            ' Integer.MaxValue serves as no practical row limit, so every row is converted.
            Return ReadQueryAsListAsync(query, AddressOf ExecuteQueryAsReaderAsync, AddressOf ReleaseConnection, converter, Integer.MaxValue)
        End Function

#End Region

#Region "SqlBulkCopy"

        ''' <summary>
        ''' Runs without retry policies and without query logging; the connection comes straight
        ''' from GetConnectionAsync.
        ''' </summary>
        Public Async Function ExecuteBulkCopyAsync(dataTable As DataTable, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task Implements IAsyncContext.ExecuteBulkCopyAsync

            Using bulkcopy As SqlBulkCopy = Await GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
                Try
                    Await bulkcopy.WriteToServerAsync(dataTable, cancelToken)
                Finally
                    ' Releases the connection after the copy whether or not it succeeded; the
                    ' Using then disposes the SqlBulkCopy.
                    ReleaseConnection()
                End Try
            End Using

        End Function

        Public Async Function ExecuteBulkCopyAsync(dataReader As IDataReader, bulkCopyParameters As SqlBulkCopyParameters, cancelToken As CancellationToken) As Task Implements IAsyncContext.ExecuteBulkCopyAsync

            Using bulkcopy As SqlBulkCopy = Await GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
                Try
                    Await bulkcopy.WriteToServerAsync(dataReader, cancelToken)
                Finally
                    ' The source reader is closed here even on failure, so the caller cannot read
                    ' from it afterwards.
                    dataReader.Close()
                    ReleaseConnection()
                End Try
            End Using

        End Function

        Private Async Function GetSqlBulkCopyObjectFromParameters(parameters As SqlBulkCopyParameters) As Task(Of SqlBulkCopy)

            ' The connection is opened according to OpenConnectionIfClosed, with no retries.
            Dim oConnection As SqlConnection = Await GetConnectionAsync()

            ' Passing the current transaction, or Nothing, makes the copy part of an open
            ' transaction, so a rollback also removes the copied rows.
            Dim bulkCopy As New SqlBulkCopy(oConnection, parameters.Options, Me.GetTransaction)
            bulkCopy.BatchSize = parameters.BatchSize
            bulkCopy.BulkCopyTimeout = parameters.Timeout
            bulkCopy.DestinationTableName = parameters.DestinationTableName
            bulkCopy.EnableStreaming = parameters.EnableStreaming
            ' Mappings are added one by one; with none, SqlBulkCopy matches columns by ordinal
            ' position.
            For Each mapping As SqlBulkCopyColumnMapping In parameters.ColumnMappings
                bulkCopy.ColumnMappings.Add(mapping)
            Next
            Return bulkCopy

        End Function

#End Region

    End Class

End Namespace
