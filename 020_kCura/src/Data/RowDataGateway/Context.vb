Imports System.Data.SqlClient
Imports kCura.Data.RowDataGateway.Logging

Namespace Data.RowDataGateway
	''' <summary>
	''' Only _connString is serialized. The connection, transaction, current command and log gateway
	''' are Nothing after deserialization, and Clone builds a working Context from the string.
	''' </summary>
	<Serializable> _
	Public Class Context
		Inherits BaseContext

		<NonSerialized> _
		Private _connection As SqlConnection
		<NonSerialized> _
		Private _transaction As SqlTransaction
		<NonSerialized> _
		Private _currentCommand As SqlCommand
		Private _connString As String
		''' <summary>
		''' Public message texts exposed as constants.
		''' </summary>
		Public Const QUERY_HINT_ERROR_MESSAGE As String = "Query processor could not produce a query plan because of the hints defined in this query. Resubmit the query without specifying any hints and without using SET FORCEPLAN."
		Public Const CANCELLATION_ERROR_MESSAGE As String = "Operation cancelled by user."
		Public Const CONNECTION_POOL_ERROR_MESSAGE As String = "Timeout expired. The timeout period elapsed prior to obtaining a connection from the pool. This may have occurred because all pooled connections were in use and max pool size was reached."

#Region " Logging Facilities "

		Private Shared _logProvider As Func(Of ILogGateway)

		''' <summary>
		''' Only the first non-null provider is stored; later calls return False and leave it
		''' unchanged. The provider is shared by every Context and is read at construction, so
		''' instances created earlier keep their gateway unless LogGateway is set.
		''' </summary>
		Public Shared Function InitializeLogProvider(ByVal provider As Func(Of ILogGateway)) As Boolean
			Dim initialized = False
			If provider IsNot Nothing AndAlso _logProvider Is Nothing Then
				_logProvider = provider
				initialized = True
			End If
			Return initialized
		End Function

		<NonSerialized>
		Private _logGateway As ILogGateway

		Public Property LogGateway As ILogGateway
			Get
				Return _logGateway
			End Get
			Set(value As ILogGateway)
				_logGateway = value
			End Set
		End Property

#End Region

		Public Sub New()
			_logGateway = If(_logProvider IsNot Nothing, _logProvider.Invoke(), Nothing)
			_connString = Config.ConnectionString
			_connection = New SqlConnection(_connString)
		End Sub

		Public Sub New(ByVal connectionData As ConnectionData)
			Me.New(connectionData.Server, connectionData.Database, connectionData.Username, connectionData.Password)
		End Sub

		''' <summary>
		''' Connects with the provider's full connection string, initial catalog included.
		''' </summary>
		Public Sub New(ByVal connectionProvider As ISqlConnectionProvider)
			Me.New(connectionProvider.GetConnection(True).ConnectionString)
		End Sub

		Public Sub New(ByVal connectionString As String)
			_logGateway = If(_logProvider IsNot Nothing, _logProvider.Invoke(), Nothing)
			_connString = kCura.Config.Config.EnsureAppNameInConnectionString(connectionString)
			_connection = New SqlConnection(_connString)
		End Sub

		Public Sub New(ByVal server As String, ByVal login As String, ByVal password As String)
			_logGateway = If(_logProvider IsNot Nothing, _logProvider.Invoke(), Nothing)
			Dim connectionstr As String = String.Format("data source={0};persist security info=False;user id={1};password={2}; workstation id=localhost;packet size=4096;connect timeout=30;", server, login, password)
			connectionstr = kCura.Config.Config.EnsureAppNameInConnectionString(connectionstr)
			_connection = New SqlConnection(connectionstr)
			_connString = connectionstr
		End Sub

		Public Sub New(ByVal server As String, ByVal database As String, ByVal login As String, ByVal password As String)
			_logGateway = If(_logProvider IsNot Nothing, _logProvider.Invoke(), Nothing)
			Dim connectionstr As String = String.Format("data source={0};initial catalog={1};persist security info=False;user id={2};password={3}; workstation id=localhost;packet size=4096;connect timeout=30;", server, database, login, password)
			connectionstr = kCura.Config.Config.EnsureAppNameInConnectionString(connectionstr)
			_connection = New SqlConnection(connectionstr)
			_connString = connectionstr
		End Sub

		''' <summary>
		''' The clone has its own connection and no transaction, and gets a gateway from the
		''' provider rather than this instance's LogGateway.
		''' </summary>
		Public Overrides Function Clone() As BaseContext
			Return New Context(_connString)
		End Function

		Public Overrides ReadOnly Property Database() As String
			Get
				Return _connection.Database
			End Get
		End Property

		Public Overrides ReadOnly Property ServerName() As String
			Get
				Return _connection.DataSource
			End Get
		End Property

		Public Overrides ReadOnly Property IsMasterDatabase() As Boolean
			Get
				Return Database.Equals("EDDS", StringComparison.CurrentCultureIgnoreCase)
			End Get
		End Property

		Public Overrides Function CreateDbParameter() As System.Data.Common.DbParameter
			Return New System.Data.SqlClient.SqlParameter()
		End Function

		Public Overrides Function GetConnection() As SqlConnection
			Return GetConnection(True)
		End Function

		''' <summary>
		''' A Broken connection has to be closed before Open will accept it. Connections that are
		''' already open or connecting are returned as they are. With openConnectionIfClosed False
		''' the connection may come back closed.
		''' </summary>
		Public Overrides Function GetConnection(ByVal openConnectionIfClosed As Boolean) As SqlConnection
			If openConnectionIfClosed Then
				If _connection.State = ConnectionState.Broken Then
					_connection.Close()
				End If
				If _connection.State = ConnectionState.Closed Then
					_connection.Open()
				End If
			End If
			Return _connection
		End Function

		Private Function GetConnectionWithRetries(ByVal logger As SqlExecutionLogger) As SqlConnection
			Return GetConnectionWithRetries(True, logger)
		End Function

		''' <summary>
		''' Retrying the open covers connect timeouts and transient errors before any command is
		''' created.
		''' </summary>
		Private Function GetConnectionWithRetries(ByVal openConnectionIfClosed As Boolean, ByVal logger As SqlExecutionLogger) As SqlConnection

			Dim result = New QueryRetryPolicy(Of SqlConnection)(Function() GetConnection(openConnectionIfClosed), logger)

			'Retry-able exceptions, in order of most common.
			result.RetryOnConnectTimeout()
			result.RetryOnAzureSqlTransientError()

			'Nothing to return on Cancellation since this exception is never returned and only thrown.
			'Return after attempting all retries / throwing all retry-able exceptions.
			Return result.RunQuery()
		End Function

		''' <summary>
		''' Opens a new connection on every call, separate from the shared one. It is not enlisted
		''' in the current transaction and Cancel does not reach it, and the caller must dispose it.
		''' </summary>
		Public Overrides Async Function GetConnectionAsync() As Task(Of SqlConnection)
			Dim connection = New SqlConnection(_connString)
			Await connection.OpenAsync()
			Return connection
		End Function

		Public Function GetConnectionState() As ConnectionState
			Return _connection.State
		End Function

		Public Overrides Function GetTransaction() As SqlTransaction
			Return _transaction
		End Function

		''' <summary>
		''' SqlConnection.Open throws on a connection that is already open. The connection must be
		''' closed here, so transactions cannot be nested on one Context.
		''' </summary>
		Public Overrides Sub BeginTransaction()
			_connection.Open()
			_transaction = _connection.BeginTransaction()
		End Sub

		''' <summary>
		''' Requires an active transaction. The connection is closed after the commit, so the next
		''' call reopens it.
		''' </summary>
		Public Overrides Sub CommitTransaction()
			_transaction.Commit()
			_transaction = Nothing
			_connection.Close()
		End Sub

		''' <summary>
		''' All errors are swallowed so this can run on cleanup paths, including when no transaction
		''' is active or the connection is already closed.
		''' </summary>
		Public Overrides Sub RollbackTransaction()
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
		Public Overrides Sub RollbackTransaction(originatingException As Exception)
			' Because Context does not record any exception information during commit or rollback, we cannot log an exception here.
			' However, we really don't need too because in the retired WFD DAC RollbackTransaction failures aren't emitted.
			RollbackTransaction()
		End Sub

		''' <summary>
		''' The connection stays open while a transaction is active, because closing it would end
		''' the transaction. Outside a transaction each execute call therefore opens and closes the
		''' shared connection once.
		''' </summary>
		Public Overrides Sub ReleaseConnection()
			If _transaction Is Nothing Then
				_connection.Close()
			End If
			ClearCurrentCommand()
		End Sub

		''' <summary>
		''' Clearing the parameters detaches them from this command. SqlClient rejects adding a
		''' SqlParameter that already belongs to another command's collection, so without this a
		''' caller could not pass the same parameter objects to a later call.
		''' </summary>
		Private Sub ClearCurrentCommand()
			If _currentCommand IsNot Nothing AndAlso _currentCommand.Parameters IsNot Nothing Then
				_currentCommand.Parameters.Clear()
			End If
			_currentCommand = Nothing
		End Sub

		''' <summary>
		''' Errors from Cancel are swallowed, and _currentCommand is cleared only when the cancel
		''' call itself succeeded.
		''' </summary>
		Public Overrides Sub Cancel()
			If Not _currentCommand Is Nothing Then
				Try
					_currentCommand.Cancel()
					_currentCommand = Nothing
				Catch
				End Try
			End If
		End Sub

		''' <summary>
		''' Database and ServerName are read from the shared connection at the time the query
		''' starts.
		''' </summary>
		Private Function LogQueryStart(ByVal statement As String, ByVal parameters As IEnumerable(Of IDbDataParameter), ByVal timeout As Integer) As SqlExecutionLogger
			Dim database As String = Me.Database
			Dim server As String = Me.ServerName
			Return SqlExecutionLogger.InitializeForStatement(LogGateway, database, server, statement, parameters, timeout)
		End Function

		Private Sub LogUnknownFailureEvent(ex As Exception, logger As SqlExecutionLogger, statement As String, parameters As IEnumerable(Of IDbDataParameter), timeout As Integer)
			Dim database As String = Me.Database
			Dim server As String = Me.ServerName
			logger.LogUnknownFailureEvent(ex, database, server, statement, parameters, timeout, TypeOf ex Is InvalidOperationException)
		End Sub

		Public Overrides Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String) As Integer
			Return ExecuteNonQuerySQLStatement(sqlStatement, Nothing, -1)
		End Function

		Public Overrides Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String, ByVal timeoutValue As Integer) As Integer
			Return ExecuteNonQuerySQLStatement(sqlStatement, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter)) As Integer
			Return ExecuteNonQuerySQLStatement(sqlStatement, parameters, -1)
		End Function

		Public Overrides Function ExecuteNonQuerySQLStatement(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As Integer
			Dim command As System.Data.SqlClient.SqlCommand = Nothing

			' Ensure setting of timeout value is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, parameters, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					' Each execute call overwrites _currentCommand, so Cancel reaches only the
					' most recent command on this Context.
					_currentCommand = command
					' SqlClient rejects a command on a connection with a pending local transaction
					' unless the command carries that transaction. Every execute method sets it
					' from GetTransaction for this reason.
					command.Transaction = GetTransaction()

					If Not parameters Is Nothing Then
						command.Parameters.AddRange(parameters.ToArray())
					End If

					command.CommandText = sqlStatement
					command.CommandTimeout = timeoutValue

					Dim result = New QueryRetryPolicy(Of Integer)( _
						Function() command.ExecuteNonQuery(), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					result.RetryOnConnectTimeout()
					result.RetryOnAzureSqlTransientError()
					' The rewritten text replaces CommandText on the same command, so the
					' parameters already added stay attached for the retry.
					result.RetryWithoutHashJoin(sqlStatement, _
						Function(updatedText As String)
							command.CommandText = updatedText
							Return command.ExecuteNonQuery()
						End Function)
					' Deadlocks and timeouts are retried only outside a transaction. SQL Server
					' rolls back the transaction of a deadlock victim, so rerunning one statement
					' inside it would not restore the earlier work.
					If CanRetryQuery Then
						result.RetryOnDeadlock()
						result.RetryOnTimeout()
					End If

					'We must not retry on cancellation as this can leave the connection in a broken state.
					result.ReturnValueOnCancellation(-1)

					'Return after attempting all retries / throwing all retry-able exceptions.
					Return result.RunQuery()
				Catch ex As Exception
					' Every failure, including those the retry policy gives up on, is logged and
					' rethrown wrapped with the statement and its parameters.
					LogUnknownFailureEvent(ex, logger, sqlStatement, parameters, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ReleaseConnection()
				End Try
			End Using
		End Function

		''' <summary>
		''' True only when no transaction is active on this Context.
		''' </summary>
		Private ReadOnly Property CanRetryQuery() As Boolean
			Get
				Return GetTransaction() Is Nothing
			End Get
		End Property

		Public Overrides Function ExecuteSqlStatementAsDataTable(ByVal sqlStatement As String) As DataTable
			Return ExecuteSqlStatementAsDataTable(sqlStatement, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataTable(ByVal sqlStatement As String, ByVal timeout As Integer) As DataTable
			Return ExecuteSqlStatementAsDataTable(sqlStatement, Nothing, timeout)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataTable(ByVal sqlStatement As String, ByVal params As IEnumerable(Of SqlParameter)) As DataTable
			Return ExecuteSqlStatementAsDataTable(sqlStatement, params, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataTable(ByVal sqlStatement As String, ByVal params As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As DataTable
			Return ExecuteSqlStatementAsDataTable(sqlStatement, params, timeoutValue, True)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataTable(ByVal sqlStatement As String, ByVal params As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer, ByVal retryWithoutHashJoin As Boolean) As DataTable
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim adapter As System.Data.SqlClient.SqlDataAdapter = Nothing
			Dim result As DataTable = Nothing

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, params, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					Dim transaction = GetTransaction()
					command.Transaction = transaction
					_currentCommand = command

					command.CommandText = sqlStatement
					command.CommandTimeout = timeoutValue
					If Not params Is Nothing Then
						For Each param As System.Data.SqlClient.SqlParameter In params
							command.Parameters.Add(param)
						Next
					End If

					Dim retryQuery = New QueryRetryPolicy(Of DataTable)( _
						Function()
							adapter = New SqlDataAdapter(command)
							Return FillDataTable(adapter)
						End Function, _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()
					If retryWithoutHashJoin Then
						retryQuery.RetryWithoutHashJoin(sqlStatement, _
							Function(updatedText As String)
								command.CommandText = updatedText
								adapter = New SqlDataAdapter(command)
								Return FillDataTable(adapter)
							End Function)
					End If
					If CanRetryQuery Then
						retryQuery.RetryOnDeadlock()
						retryQuery.RetryOnTimeout()
					End If

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()

				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, params, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, params)
				Finally
					ReleaseConnection()
				End Try

				Return result
			End Using
		End Function

		''' <summary>
		''' Fill into a DataTable loads only the first result set. Use FillDataSet to get one table
		''' per result set.
		''' </summary>
		Private Function FillDataTable(ByVal dataAdapter As SqlDataAdapter) As DataTable
			Dim table = New DataTable()
			dataAdapter.Fill(table)
			Return table
		End Function

		Public Overrides Function ExecuteSqlStatementAsDbDataReader(ByVal sqlStatement As String) As System.Data.Common.DbDataReader
			Return ExecuteSqlStatementAsDbDataReader(sqlStatement, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDbDataReader(ByVal sqlStatement As String, ByVal timeoutValue As Integer) As System.Data.Common.DbDataReader
			Return ExecuteSqlStatementAsDbDataReader(sqlStatement, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDbDataReader(ByVal sqlStatement As String, ByVal params As IEnumerable(Of System.Data.Common.DbParameter)) As System.Data.Common.DbDataReader
			Return ExecuteSqlStatementAsDbDataReader(sqlStatement, params, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDbDataReader(ByVal sqlStatement As String, ByVal params As IEnumerable(Of System.Data.Common.DbParameter), ByVal timeoutValue As Integer) As System.Data.Common.DbDataReader
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As System.Data.SqlClient.SqlDataReader = Nothing

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, params, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					command.CommandTimeout = timeoutValue
					_currentCommand = command
					If Not params Is Nothing Then
						For Each param As System.Data.Common.DbParameter In params
							command.Parameters.Add(param)
						Next
					End If

					Dim behavior = CalculateCommandBehaviorForReader(command, False)

					Dim retryQuery = New QueryRetryPolicy(Of SqlDataReader)( _
						Function() command.ExecuteReader(behavior), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'For DataReaders, the code that consumes the reader of course cannot retry as it may have already read an unknown number of rows.
					'So, any exception that may occur during that consumption would go outside the scope of this function.
					'However, we need to clean up the connection if an exception occurs during the initial retrieval of the DataReader.
					retryQuery.OnAnyException(AddressOf ReleaseConnection)

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, params, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, params)
				Finally
					' Only the command reference is cleared here, not the connection. The returned
					' reader still needs the connection open; with CloseConnection, closing the
					' reader closes it.
					ClearCurrentCommand()
				End Try
			End Using

			Return result
		End Function

		''' <summary>
		''' Returns CloseConnection only when the command has no transaction, because closing the
		''' shared connection would end the transaction. With no transaction and sequentialAccess
		''' True the result is CloseConnection Or SequentialAccess; inside a transaction the same
		''' call gives SequentialAccess alone. Set command.Transaction before calling this.
		''' </summary>
		Public Function CalculateCommandBehaviorForReader(ByVal command As System.Data.IDbCommand, ByVal sequentialAccess As Boolean) As CommandBehavior
			Dim behavior As CommandBehavior = CommandBehavior.CloseConnection
			If command.Transaction IsNot Nothing Then
				behavior = CommandBehavior.Default
			End If
			If sequentialAccess Then
				behavior = behavior Or CommandBehavior.SequentialAccess
			End If
			Return behavior
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String) As T
			Return ExecuteSqlStatementAsScalar(Of T)(sqlStatement, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter)) As T
			Return ExecuteSqlStatementAsScalar(Of T)(sqlStatement, parameters, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String, ByVal parameters As IEnumerable, ByVal throwCancelledException As Boolean, Optional ByVal timeoutValue As Integer = -1) As T
			' CType(Nothing, T) gives the default of T. A cancelled scalar read as Integer
			' therefore comes back as 0, not Nothing.
			Return CType(ExecuteSqlStatementAsScalar(sqlStatement, parameters, throwCancelledException, timeoutValue), T)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String, ByVal timeoutValue As Integer) As T
			Return ExecuteSqlStatementAsScalar(Of T)(sqlStatement, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As T
			Return CType(ExecuteSqlStatementAsScalar(sqlStatement, CType(parameters, IEnumerable), timeoutValue), T)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(Of T)(ByVal sqlStatement As String, ByVal ParamArray parameterCollection As SqlParameter()) As T
			Return CType(ExecuteSqlStatementAsScalar(sqlStatement, parameterCollection), T)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(ByVal sqlStatement As String, ByVal ParamArray parameterCollection As System.Data.SqlClient.SqlParameter()) As Object
			Return ExecuteSqlStatementAsScalar(sqlStatement, CType(parameterCollection, IEnumerable), -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(ByVal sqlStatement As String, ByVal parameters As IEnumerable, Optional ByVal timeoutValue As Integer = -1) As Object
			Return ExecuteSqlStatementAsScalar(sqlStatement, parameters, False, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalar(ByVal sqlStatement As String, ByVal parameters As IEnumerable, ByVal throwCancelledException As Boolean, Optional ByVal timeoutValue As Integer = -1) As Object
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As Object

			Dim [paramArray] As IEnumerable(Of SqlParameter) = Nothing
			If (parameters IsNot Nothing) Then
				' Cast throws InvalidCastException for any element that is not a SqlParameter.
				' ToArray materializes the sequence once, so logging and the command see the same
				' items.
				[paramArray] = parameters.Cast(Of SqlParameter).ToArray()
			End If
			' Ensure that we always have a non-nothing set of SQL parameters
			If ([paramArray] Is Nothing) Then
				[paramArray] = New SqlParameter() {}
			End If

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, [paramArray], timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue
					For Each param As SqlParameter In [paramArray]
						command.Parameters.Add(param)
					Next

					Dim retryQuery = New QueryRetryPolicy(Of Object)(Function() command.ExecuteScalar(), logger)
					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()
					retryQuery.RetryWithoutHashJoin(sqlStatement, _
						Function(updatedText As String)
							command.CommandText = updatedText
							Return command.ExecuteScalar()
						End Function)

					'Most usages of Configuration.Manager.ChicagoSettings would check for and handle query timeout within the call.
					'However, there are a few instances where it checks DidExecutionTimeOutOccur. For those cases, we throw the exception
					If Not throwCancelledException Then
						retryQuery.ReturnValueOnCancellation(Nothing)
					End If

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, [paramArray], timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ReleaseConnection()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteSqlStatementAsScalarWithInnerTransaction(ByVal sqlStatement As String, ByVal parameters As IEnumerable, Optional ByVal timeoutValue As Integer = -1) As Object
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As Object = Nothing

			Dim [paramArray] As IEnumerable(Of SqlParameter) = Nothing
			If (parameters IsNot Nothing) Then
				[paramArray] = parameters.Cast(Of SqlParameter).ToArray()
			End If
			' Ensure that we always have a non-nothing set of SQL parameters
			If ([paramArray] Is Nothing) Then
				[paramArray] = New SqlParameter() {}
			End If

			' Ensure that setting of timeout value is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, [paramArray], timeoutValue)

				' BeginTransaction runs before the Try, so if opening the connection fails there
				' is no rollback; the Context must have no open connection or transaction on
				' entry. Deadlock and timeout retries are never added in this method.
				BeginTransaction()
				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue
					For Each param As System.Data.SqlClient.SqlParameter In [paramArray]
						command.Parameters.Add(param)
					Next

					Dim retryQuery = New QueryRetryPolicy(Of Object)( _
						Function()
							Dim scalarResult As Object = command.ExecuteScalar()
							'We do not need to follow the same pattern as the original here, as we now rollback transactions on exceptions.
							CommitTransaction()
							Return scalarResult
						End Function, _
						logger _
					)

					'Retry-able exceptions.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()
					retryQuery.RetryWithoutHashJoin(sqlStatement, _
						Function(updatedText As String)
							RollbackTransaction()
							command.Parameters.Clear()
							Return ExecuteSqlStatementAsScalarWithInnerTransaction(updatedText, parameters, timeoutValue)
						End Function)

					'We need to always return Nothing to match the original behaviour. Specifically, the ExecuteException should always happen, but Config.ThrowCancelledExceptions is set to false.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
					If _transaction IsNot Nothing Then
						RollbackTransaction()
					End If
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, [paramArray], timeoutValue)
					'Try a rollback just to be safe, it will fail silently if nothing or already rolled back successfully
					RollbackTransaction()
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ReleaseConnection()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteSqlStatementAsList(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T)) As List(Of T)
			Return ExecuteSqlStatementAsList(Of T)(sqlStatement, converter, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsList(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal timeoutValue As Integer) As List(Of T)
			Return ExecuteSqlStatementAsList(Of T)(sqlStatement, converter, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsList(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal parameters As IEnumerable(Of SqlParameter)) As List(Of T)
			Return ExecuteSqlStatementAsList(Of T)(sqlStatement, converter, parameters, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsList(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal parameters As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As List(Of T)
			Dim result As List(Of T) = New List(Of T)
			' New SqlParameter(-1) {} gives an upper bound of -1, which is an empty array, not one
			' element.
			Dim [paramArray] As IEnumerable(Of SqlParameter) = If(parameters Is Nothing, New SqlParameter(-1) {}, parameters)
			Dim currentObject As T
			Try
				Using reader As SqlDataReader = Me.ExecuteSQLStatementAsReader(sqlStatement, [paramArray], timeoutValue)
					' A cancelled query yields a Nothing reader, and the result is an empty list.
					If Not reader Is Nothing Then
						Do While reader.Read()
							currentObject = converter.Invoke(reader)
							result.Add(currentObject)
						Loop
					End If
				End Using
			Catch ex As Exception
				' Failures from ExecuteSQLStatementAsReader arrive already wrapped and are wrapped
				' again here, so the SQL error sits two InnerException levels down. Converter
				' exceptions are wrapped once.
				Throw New ExecuteSQLStatementFailedException("SQL Statement Failed:" & Environment.NewLine & sqlStatement, ex)
			Finally
				ReleaseConnection()
			End Try
			Return result
		End Function

		Public Overrides Function ExecuteSqlStatementAsObject(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T)) As T
			Return ExecuteSqlStatementAsObject(Of T)(sqlStatement, converter, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsObject(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal timeoutValue As Integer) As T
			Return ExecuteSqlStatementAsObject(Of T)(sqlStatement, converter, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsObject(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal parameters As IEnumerable(Of SqlParameter)) As T
			Return ExecuteSqlStatementAsObject(Of T)(sqlStatement, converter, parameters, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsObject(Of T)(ByVal sqlStatement As String, ByVal converter As Func(Of SqlDataReader, T), ByVal parameters As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As T
			Dim result As T
			Dim [paramArray] As IEnumerable(Of SqlParameter) = If(parameters Is Nothing, New SqlParameter(-1) {}, parameters)
			Try
				Using reader As SqlDataReader = Me.ExecuteSQLStatementAsReader(sqlStatement, [paramArray], timeoutValue)
					' Only the first row is converted; any later rows are discarded when the
					' reader is disposed. With no rows or on cancellation the result is the
					' default of T (Nothing, or zero for value types).
					If Not reader Is Nothing AndAlso reader.Read() Then
						result = converter.Invoke(reader)
					End If
				End Using
			Catch ex As Exception
				Throw New ExecuteSQLStatementFailedException("SQL Statement Failed:" & Environment.NewLine & sqlStatement, ex)
			Finally
				ReleaseConnection()
			End Try
			Return result
		End Function

		Public Overrides Function ExecuteSQLStatementGetSecondDataTable(ByVal sqlStatement As String, Optional ByVal timeoutValue As Integer = -1) As DataTable
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As DataTable

			' Ensure that setting of timeout value is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			' This statement takes no parameters, so an empty array is logged.
			Using logger = LogQueryStart(sqlStatement, New SqlParameter(-1) {}, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue

					Dim retryQuery = New QueryRetryPolicy(Of DataTable)( _
						Function()
							Dim adapter = New SqlDataAdapter(command)
							Dim dataset = FillDataSet(adapter)
							' Tables is zero-based, so index 1 is the second result set. A
							' statement that returns a single result set fails on this index and
							' surfaces as ExecuteSQLStatementFailedException.
							Return dataset.Tables(1)
						End Function, _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, New SqlParameter(-1) {}, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement)
				Finally
					ReleaseConnection()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteSQLStatementAsReader(ByVal sqlStatement As String, Optional ByVal timeoutValue As Integer = -1) As SqlDataReader
			Return ExecuteSQLStatementAsReader(sqlStatement, New SqlParameter(-1) {}, timeoutValue)
		End Function

		Public Overrides Function ExecuteSQLStatementAsReader(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter), Optional ByVal timeoutValue As Integer = -1) As SqlDataReader
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As SqlDataReader

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			If (parameters Is Nothing) Then
				parameters = New SqlParameter(-1) {}
			End If

			Using logger = LogQueryStart(sqlStatement, parameters, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue

					For Each param As System.Data.SqlClient.SqlParameter In parameters
						command.Parameters.Add(param)
					Next
					Dim behavior = CalculateCommandBehaviorForReader(command, False)

					Dim retryQuery = New QueryRetryPolicy(Of SqlDataReader)( _
						Function() command.ExecuteReader(behavior), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'For DataReaders, the code that consumes the reader of course cannot retry as it may have already read an unknown number of rows.
					'So, any exception that may occur during that consumption would go outside the scope of this function.
					'However, we need to clean up the connection if an exception occurs during the initial retrieval of the DataReader.
					retryQuery.OnAnyException(AddressOf ReleaseConnection)

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, parameters, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ClearCurrentCommand()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteProcedureAsReader(ByVal procedureName As String, ByVal parameters As IEnumerable(Of SqlParameter), Optional ByVal timeoutValue As Integer = -1) As SqlDataReader
			Dim command As System.Data.SqlClient.SqlCommand
			Dim result As SqlDataReader

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			If (parameters Is Nothing) Then
				parameters = New SqlParameter(-1) {}
			End If

			Using logger = LogQueryStart(procedureName, parameters, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = procedureName
					command.CommandType = CommandType.StoredProcedure
					For Each param As System.Data.SqlClient.SqlParameter In parameters
						command.Parameters.Add(param)
					Next
					_currentCommand = command
					command.CommandTimeout = timeoutValue
					Dim behavior = CalculateCommandBehaviorForReader(command, False)

					Dim retryQuery = New QueryRetryPolicy(Of SqlDataReader)( _
						Function() command.ExecuteReader(behavior), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'For DataReaders, the code that consumes the reader of course cannot retry as it may have already read an unknown number of rows.
					'So, any exception that may occur during that consumption would go outside the scope of this function.
					'However, we need to clean up the connection if an exception occurs during the initial retrieval of the DataReader.
					retryQuery.OnAnyException(AddressOf ReleaseConnection)

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, procedureName, parameters, timeoutValue)
					Throw New ExecuteSQLStatementFailedException("Stored Procedure Failed", procedureName, parameters, ex)
				Finally
					ClearCurrentCommand()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteProcedureNonQuery(ByVal procedureName As String, ByVal parameters As IEnumerable(Of SqlParameter), Optional ByVal timeoutValue As Integer = -1) As Integer
			Dim command As System.Data.SqlClient.SqlCommand
			Dim result As Integer

			' Ensure that setting of timeout value is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			If (parameters Is Nothing) Then
				parameters = New SqlParameter(-1) {}
			End If

			Using logger = LogQueryStart(procedureName, parameters, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = procedureName
					command.CommandType = CommandType.StoredProcedure
					For Each param As System.Data.SqlClient.SqlParameter In parameters
						command.Parameters.Add(param)
					Next
					_currentCommand = command
					command.CommandTimeout = timeoutValue

					Dim retryQuery = New QueryRetryPolicy(Of Integer)( _
						Function() command.ExecuteNonQuery(), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, procedureName, parameters, timeoutValue)
					Throw New ExecuteSQLStatementFailedException("Stored Procedure Failed", procedureName, parameters, ex)
				Finally
					ReleaseConnection()
				End Try
			End Using

			Return result
		End Function

		Public Overrides Function ExecuteParameterizedSQLStatementAsReader(ByVal sqlStatement As String, ByVal parameters As IEnumerable, Optional ByVal timeoutValue As Integer = -1, Optional ByVal sequentialAccess As Boolean = False) As SqlDataReader
			Dim command As System.Data.SqlClient.SqlCommand = Nothing
			Dim result As SqlDataReader

			'Ensure that setting of query timeouts is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Dim [paramArray] As IEnumerable(Of SqlParameter) = Nothing
			If (parameters IsNot Nothing) Then
				[paramArray] = parameters.Cast(Of SqlParameter).ToArray()
			End If

			' Ensure that we always have a non-nothing set of SQL parameters
			If ([paramArray] Is Nothing) Then
				[paramArray] = New SqlParameter() {}
			End If

			Using logger = LogQueryStart(sqlStatement, [paramArray], timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue
					For Each param As System.Data.SqlClient.SqlParameter In [paramArray]
						command.Parameters.Add(param)
					Next
					' With SequentialAccess the caller must read columns in ordinal order, and
					' each column only once.
					Dim behavior = CalculateCommandBehaviorForReader(command, sequentialAccess)

					Dim retryQuery = New QueryRetryPolicy(Of SqlDataReader)( _
						Function() command.ExecuteReader(behavior), _
						logger _
					)

					'Retry-able exceptions, in order of most common.
					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()

					'For DataReaders, the code that consumes the reader of course cannot retry as it may have already read an unknown number of rows.
					'So, any exception that may occur during that consumption would go outside the scope of this function.
					'However, we need to clean up the connection if an exception occurs during the initial retrieval of the DataReader.
					retryQuery.OnAnyException(AddressOf ReleaseConnection)

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, [paramArray], timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ClearCurrentCommand()
				End Try
			End Using


			Return result
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataSet(ByVal statement As String) As DataSet
			Return ExecuteSqlStatementAsDataSet(statement, Nothing, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataSet(ByVal statement As String, ByVal parameters As IEnumerable(Of SqlParameter)) As DataSet
			Return ExecuteSqlStatementAsDataSet(statement, parameters, -1)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataSet(ByVal statement As String, ByVal timeoutValue As Integer) As DataSet
			Return ExecuteSqlStatementAsDataSet(statement, Nothing, timeoutValue)
		End Function

		Public Overrides Function ExecuteSqlStatementAsDataSet(ByVal sqlStatement As String, ByVal parameters As IEnumerable(Of SqlParameter), ByVal timeoutValue As Integer) As DataSet
			Dim command As System.Data.SqlClient.SqlCommand
			Dim adapter As System.Data.SqlClient.SqlDataAdapter
			Dim result As DataSet

			' Each result set becomes one table in the returned DataSet.
			If (parameters Is Nothing) Then
				parameters = New SqlParameter(-1) {}
			End If

			' Ensure that setting of timeout value is done through configuration options
			timeoutValue = Config.SanitizeCommandTimeout(timeoutValue)

			Using logger = LogQueryStart(sqlStatement, parameters, timeoutValue)

				Try
					command = GetConnectionWithRetries(logger).CreateCommand()
					command.Transaction = GetTransaction()
					command.CommandText = sqlStatement
					_currentCommand = command
					command.CommandTimeout = timeoutValue
					For Each param As System.Data.SqlClient.SqlParameter In parameters
						command.Parameters.Add(param)
					Next

					Dim retryQuery = New QueryRetryPolicy(Of DataSet)( _
						Function()
							adapter = New SqlDataAdapter(command)
							Return FillDataSet(adapter)
						End Function, _
						logger _
					)

					retryQuery.RetryOnConnectTimeout()
					retryQuery.RetryOnAzureSqlTransientError()
					If CanRetryQuery Then
						retryQuery.RetryOnDeadlock()
						retryQuery.RetryOnTimeout()
					End If

					'We must not retry on cancellation as this can leave the connection in a broken state.
					retryQuery.ReturnValueOnCancellation(Nothing)

					'Return after attempting all retries / throwing all retry-able exceptions.
					result = retryQuery.RunQuery()
				Catch ex As Exception
					LogUnknownFailureEvent(ex, logger, sqlStatement, parameters, timeoutValue)
					Throw New ExecuteSQLStatementFailedException(ex, sqlStatement, parameters)
				Finally
					ReleaseConnection()
				End Try
			End Using

			Return result
		End Function

		''' <summary>
		''' Fill leaves an already open connection open, so the Finally block of the caller still
		''' decides when it closes.
		''' </summary>
		Private Function FillDataSet(ByVal dataAdapter As SqlDataAdapter) As DataSet
			Dim dataset = New DataSet()
			dataAdapter.Fill(dataset)
			Return dataset
		End Function

		Public Overrides Function GetHashCode() As Integer
			' The hash is server and database joined with no separator. Server "ab" with database
			' "c" gives the same string as server "a" with database "bc". Credentials and
			' transaction state are not part of it.
			Return (Me.ServerName() & Me.Database()).GetHashCode()
		End Function

		''' <summary>
		''' Equality is decided by hash code alone, so it follows the same server-plus-database
		''' rule.
		''' </summary>
		Public Overrides Function Equals(ByVal db As Object) As Boolean
			Return db IsNot Nothing AndAlso db.GetHashCode() = Me.GetHashCode()
		End Function

#Region "Bulk Copy"
		''' <summary>
		''' Essentially a wrapper for SqlBulkCopy
		''' </summary>
		''' <param name="dataTable">The data to be copied to the DB. Processed by SqlBulkCopy.WriteToServer(datatable)</param>
		Public Overrides Sub ExecuteBulkCopy(ByVal dataTable As DataTable, ByVal bulkCopyParameters As SqlBulkCopyParameters)
			' Bulk copy has no retry policy and no query logging. The connection is released
			' whether or not the write succeeds.
			Using bcopy As SqlBulkCopy = GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
				Try
					bcopy.WriteToServer(dataTable)
				Finally
					ReleaseConnection()
				End Try
			End Using
		End Sub

		''' <summary>
		''' Essentially a wrapper for SqlBulkCopy
		''' </summary>
		''' <param name="dataReader">The data to be copied to the DB. Processed by SqlBulkCopy.WriteToServer(reader)</param>
		Public Overrides Sub ExecuteBulkCopy(ByVal dataReader As IDataReader, ByVal bulkCopyParameters As SqlBulkCopyParameters)
			Using bcopy As SqlBulkCopy = GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
				Try
					bcopy.WriteToServer(dataReader)
				Finally
					' The caller's reader is closed by this method, including on failure.
					dataReader.Close()
					ReleaseConnection()
				End Try
			End Using
		End Sub

		''' <summary>
		''' Gets an instance of a SqlBulkCopy object configured according to the SqlBulkCopyParameters passed in
		''' </summary>
		''' <param name="parameters">Any subset of configurable SqlBulkCopy properties</param>
		''' <returns></returns>
		Private Function GetSqlBulkCopyObjectFromParameters(ByVal parameters As SqlBulkCopyParameters) As SqlBulkCopy
			' Opens the shared connection if it is closed and enlists the copy in the current
			' transaction. SqlBulkCopy throws if Options includes UseInternalTransaction while a
			' transaction is passed.
			Dim bcopy As New SqlBulkCopy(Me.GetConnection, parameters.Options, Me.GetTransaction)

			bcopy.BatchSize = parameters.BatchSize
			bcopy.BulkCopyTimeout = parameters.Timeout
			bcopy.DestinationTableName = parameters.DestinationTableName
			bcopy.EnableStreaming = parameters.EnableStreaming
			For Each mapping As SqlBulkCopyColumnMapping In parameters.ColumnMappings
				bcopy.ColumnMappings.Add(mapping)
			Next

			Return bcopy
		End Function

#End Region

#Region " Async "

		' The QueryInformation overloads run through the statement methods above, so they share
		' their retries, logging, connection handling and transaction.

		Private Shared Function GetSqlParameters(ByVal query As QueryInformation) As IEnumerable(Of SqlParameter)
			Return query.Cast(Of SqlParameter)().ToArray()
		End Function

		Public Overrides Async Function GetConnectionAsync(ByVal cancellationToken As Threading.CancellationToken) As Task(Of SqlConnection)
			Dim connection = New SqlConnection(_connString)
			Await connection.OpenAsync(cancellationToken)
			Return connection
		End Function

		Public Overrides Function BeginTransactionAsync() As Task
			Return BeginTransactionAsync(Threading.CancellationToken.None)
		End Function

		Public Overrides Async Function BeginTransactionAsync(ByVal cancelToken As Threading.CancellationToken) As Task
			Await _connection.OpenAsync(cancelToken)
			_transaction = _connection.BeginTransaction()
		End Function

		Public Overrides Function ExecuteNonQueryAsync(ByVal query As QueryInformation) As Task(Of Integer)
			If query.ExecuteAsStroedProcedure Then Return Task.FromResult(ExecuteProcedureNonQuery(query.Statement, GetSqlParameters(query), query.TimeOut))
			Return Task.FromResult(ExecuteNonQuerySQLStatement(query.Statement, GetSqlParameters(query), query.TimeOut))
		End Function

		Public Overrides Function ExecuteQueryAsReaderAsync(ByVal query As QueryInformation) As Task(Of SqlDataReader)
			If query.ExecuteAsStroedProcedure Then Return Task.FromResult(ExecuteProcedureAsReader(query.Statement, GetSqlParameters(query), query.TimeOut))
			Return Task.FromResult(ExecuteSQLStatementAsReader(query.Statement, GetSqlParameters(query), query.TimeOut))
		End Function

		Public Overrides Async Function ExecuteQueryAsDataTableAsync(ByVal query As QueryInformation) As Task(Of DataTable)
			If Not query.ExecuteAsStroedProcedure Then Return ExecuteSqlStatementAsDataTable(query.Statement, GetSqlParameters(query), query.TimeOut, query.RetryWithoutHashJoin)
			Dim table As New DataTable()
			Try
				Using reader As SqlDataReader = Await ExecuteQueryAsReaderAsync(query)
					If reader IsNot Nothing Then table.Load(reader)
				End Using
			Finally
				ReleaseConnection()
			End Try
			Return table
		End Function

		Public Overrides Function ExecuteQueryAsScalarAsync(Of T)(ByVal query As QueryInformation) As Task(Of T)
			If query.ExecuteAsStroedProcedure Then Return ExecuteQueryAsObjectAsync(Of T)(query, Function(reader As IDataReader) Task.FromResult(CType(reader(0), T)))
			Return Task.FromResult(ExecuteSqlStatementAsScalar(Of T)(query.Statement, GetSqlParameters(query), query.TimeOut))
		End Function

		Public Overrides Function ExecuteQueryAsObjectAsync(Of T)(ByVal query As QueryInformation, ByVal converter As Func(Of IDataReader, Task(Of T))) As Task(Of T)
			Return ExecuteQueryAsObjectAsync(query, Function(reader As IDataReader, token As Threading.CancellationToken) converter(reader))
		End Function

		''' <summary>
		''' Only the first row is converted, as in ExecuteSqlStatementAsObject.
		''' </summary>
		Public Overrides Async Function ExecuteQueryAsObjectAsync(Of T)(ByVal query As QueryInformation, ByVal converter As Func(Of IDataReader, Threading.CancellationToken, Task(Of T))) As Task(Of T)
			Return (Await ReadQueryAsListAsync(query, AddressOf ExecuteQueryAsReaderAsync, AddressOf ReleaseConnection, converter, 1)).FirstOrDefault()
		End Function

		Public Overrides Function ExecuteQueryAsListAsync(Of T)(ByVal query As QueryInformation, ByVal converter As Func(Of IDataReader, Task(Of T))) As Task(Of List(Of T))
			Return ExecuteQueryAsListAsync(query, Function(reader As IDataReader, token As Threading.CancellationToken) converter(reader))
		End Function

		Public Overrides Function ExecuteQueryAsListAsync(Of T)(ByVal query As QueryInformation, ByVal converter As Func(Of IDataReader, Threading.CancellationToken, Task(Of T))) As Task(Of List(Of T))
			Return ReadQueryAsListAsync(query, AddressOf ExecuteQueryAsReaderAsync, AddressOf ReleaseConnection, converter, Integer.MaxValue)
		End Function

		Public Overrides Async Function ExecuteBulkCopyAsync(ByVal dataTable As DataTable, ByVal bulkCopyParameters As SqlBulkCopyParameters, ByVal cancelToken As Threading.CancellationToken) As Task
			Using bcopy As SqlBulkCopy = GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
				Try
					Await bcopy.WriteToServerAsync(dataTable, cancelToken)
				Finally
					ReleaseConnection()
				End Try
			End Using
		End Function

		Public Overrides Async Function ExecuteBulkCopyAsync(ByVal dataReader As IDataReader, ByVal bulkCopyParameters As SqlBulkCopyParameters, ByVal cancelToken As Threading.CancellationToken) As Task
			Using bcopy As SqlBulkCopy = GetSqlBulkCopyObjectFromParameters(bulkCopyParameters)
				Try
					Await bcopy.WriteToServerAsync(dataReader, cancelToken)
				Finally
					dataReader.Close()
					ReleaseConnection()
				End Try
			End Using
		End Function

#End Region

	End Class

End Namespace
