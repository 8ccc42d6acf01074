' Records the lifecycle of one SQL statement through an ILogGateway. InitializeForStatement tags
' the gateway with a new QueryId and logs the start. The returned logger writes retries,
' cancellations and failures through that same tagged gateway, and Dispose logs completion, so
' every entry for one statement shares an id. Parameters are logged through
' SerializationFriendlyParameter, which keeps only values of listed types and truncates long
' strings. SqlTransactionLogger does the same for a transaction by swapping a TransactionId-tagged
' gateway in and out.
Imports System.Data.SqlClient
Imports kCura.Data.RowDataGateway.Logging
Imports kCura.Utility.Extensions

Namespace Data.RowDataGateway.Logging
	''' <summary>
	''' Class does not disinfect logging. As a result, sensitive data could be exposed in parameters or canceled queries. This should not go to disk, but if it's going to a remote service, it may be of concern.
	''' </summary>
	Public Class SqlExecutionLogger
		Implements IDisposable

		''' <summary>
		''' May be Nothing. Every call on it uses ?., so a logger built without a gateway silently
		''' does nothing.
		''' </summary>
		Public ReadOnly Property LogGateway As ILogGateway

		''' <summary>
		''' Guards Dispose so "Query Complete" is written at most once.
		''' </summary>
		Private disposedValue As Boolean

		Protected Sub New(gateway As ILogGateway)
			LogGateway = gateway
		End Sub


		''' <summary>
		''' When gateway is Nothing, no start entry is written and the returned logger is a no-op.
		''' PushProperty returns a new gateway carrying QueryId, and that tagged gateway, not the
		''' caller's, is what the logger keeps. The Select is deferred, so the parameter wrappers
		''' are built only when the log enumerates them.
		''' </summary>
		Friend Shared Function InitializeForStatement(gateway As ILogGateway, dbName As String, dbServer As String, statement As String, parameters As IEnumerable(Of IDataParameter), timeout As Integer) As SqlExecutionLogger
			If Not gateway Is Nothing Then
				Dim loggableParameters As IEnumerable(Of SerializationFriendlyParameter) = If(parameters Is Nothing, Nothing, parameters.Select(Function(p) New SerializationFriendlyParameter(p)))
				gateway = gateway.PushProperty("QueryId", Guid.NewGuid, False)
				gateway.LogVerbose("Query Start - Server: {server}, Database: {database}, Timeout: {timeout}, Statement: {statement}, Parameters: {@params}", dbServer, dbName, timeout, statement, loggableParameters)
			End If

			Return New SqlExecutionLogger(gateway)
		End Function


		''' <summary>
		''' Passed in statement is logged verbatim, so overly sensitive data should be checked.
		''' </summary>
		''' <param name="ex"></param>
		''' <param name="statement"></param>
		''' <param name="parameters"></param>
		''' <remarks>Does not check sensitive data</remarks>
		Public Sub LogUnknownFailureEvent(ex As Exception, dbName As String, dbServer As String, statement As String, parameters As IEnumerable(Of IDataParameter), timeout As Integer, invalidOperationOccurred As Boolean)
			Dim loggableParameters As IEnumerable(Of SerializationFriendlyParameter) = If(parameters Is Nothing, Nothing, parameters.Select(Function(p) New SerializationFriendlyParameter(p)))
			' SqlException adds its error Number to the entry; any other exception type is logged
			' without it.
			Dim sqlEx As SqlException = TryCast(ex, SqlException)
			If Not sqlEx Is Nothing Then
				LogGateway?.LogError(ex, "Query Failed - Number: {number}, Server: {server}, Database: {database}, Timeout: {timeout}, Statement: {statement}, Parameters: {@params}, InvalidOperationOccurred: {IOO}", sqlEx.Number, dbServer, dbName, timeout, statement, loggableParameters, invalidOperationOccurred)
			Else
				LogGateway?.LogError(ex, "Query Failed - Server: {server}, Database: {database}, Timeout: {timeout}, Statement: {statement}, Parameters: {@params}, InvalidOperationOccurred: {IOO}", dbServer, dbName, timeout, statement, loggableParameters, invalidOperationOccurred)
			End If
		End Sub

		Public Function LogCancelledEvent(ex As Exception) As SqlExecutionLogger
			' Returns Me, like the other retry and warning methods, so calls can be chained on the
			' same logger.
			Return LogWarning(ex, "Query Cancelled")
		End Function

		Public Function LogQueryHintRetry(ex As Exception) As SqlExecutionLogger
			Return LogWarning(ex, "Query hints necessitate rerun")
		End Function

		Public Function LogDeadlockEvent(ex As SqlException, deadlockAttemptNumber As Integer, maxAttempts As Integer) As SqlExecutionLogger
			LogGateway?.LogWarning(ex, "Warning: Deadlock (Number:{number}) on attempt number {attemptNumber}/{maxAttempts} - statement will rerun", ex.Number, deadlockAttemptNumber, maxAttempts)
			' Besides the warning, a retry metric is recorded, labelled "Deadlock" here,
			' timeoutType for timeouts, and "AzureSqlTransientError" for transient errors.
			LogGateway?.LogRetryEventMetric("Deadlock")
			Return Me
		End Function

		Public Function LogTimeoutRetryEvent(ex As Exception, timeoutType As String, timeoutAttemptNumber As Integer, maxAttempts As Integer) As SqlExecutionLogger
			LogGateway?.LogWarning(ex, "Warning: Timeout (Type: {timeoutType}) on attempt number {attemptNumber}/{maxAttempts} - statement will rerun", timeoutType, timeoutAttemptNumber, maxAttempts)
			LogGateway?.LogRetryEventMetric(timeoutType)
			Return Me
		End Function

		Public Function LogAzureSqlTransientEvent(ex As SqlException, transientErrorAttemptNumber As Integer, maxAttempts As Integer) As SqlExecutionLogger
			LogGateway?.LogWarning(ex, "Warning: Azure Sql Transient Error (Number:{number}) on attempt number {attemptNumber}/{maxAttempts} - statement will rerun", ex.Number, transientErrorAttemptNumber, maxAttempts)
			LogGateway?.LogRetryEventMetric("AzureSqlTransientError")
			Return Me
		End Function

		Private Function LogWarning(ex As Exception, warningMessage As String) As SqlExecutionLogger
			LogGateway?.LogWarning(ex, "Warning: {warningMessage}", warningMessage)
			Return Me
		End Function

		''' <summary>
		''' A log-friendly copy of an IDataParameter holding its name, DbType text and a filtered
		''' value.
		''' </summary>
		Public Class SerializationFriendlyParameter
			Private _value As [Object]
			''' <summary>
			''' Matched by exact runtime type, so subclasses and types not listed, such as a Byte()
			''' array (not the same type as Byte), get the placeholder message instead of their
			''' value.
			''' </summary>
			Private Shared ReadOnly _whitelist As New List(Of Type) From {
				GetType(Byte),
				GetType(SByte),
				GetType(Boolean),
				GetType(Char),
				GetType(String),
				GetType(Single),
				GetType(Int16),
				GetType(UInt16),
				GetType(Int32),
				GetType(UInt32),
				GetType(Int64),
				GetType(UInt64),
				GetType(Decimal),
				GetType(Double),
				GetType(DateTime),
				GetType(Date),
				GetType(DateAndTime),
				GetType(DateTimeOffset),
				GetType(TimeSpan),
				GetType(Guid),
				GetType(DBNull)
			}
			''' <summary>
			''' Only String values are truncated; other listed types are logged as they are.
			''' </summary>
			Private Shared ReadOnly _shrinkTypes As New List(Of Type) From {
				GetType(String)
			}
			Private _parameterLoggingMaxLength As Integer

			Public Property Name As String
			Public Property Value As [Object]
				Get
					Return _value
				End Get
				Set(value As [Object])
					' The raw value is never stored: it is replaced by either the placeholder text
					' or the shrunk value.
					If Not IsWhitelistedType(value) Then
						_value = "Unable to display parameter value: This DBType has not been whitelisted for destructuring in the logs."
					Else
						_value = ShrinkValue(value)
					End If
				End Set
			End Property

			Public Property DbType As String

			Sub New(input As IDataParameter)
				Me.New(input, Config.ParameterLoggingMaxLength)
			End Sub

			''' <summary>
			''' _parameterLoggingMaxLength must be set before Value, because the Value setter calls
			''' ShrinkValue, which reads it. Set in the other order, the length would still be 0 and
			''' every non-empty string would be cut to nothing.
			''' </summary>
			Sub New(input As IDataParameter, overrideParameterLoggingMaxLength As Integer)
				_parameterLoggingMaxLength = overrideParameterLoggingMaxLength
				Name = input.ParameterName
				Value = input.Value
				DbType = input.DbType.ToString
			End Sub

			Friend Function IsWhitelistedType(objectValue As Object) As Boolean
				Dim whitelisted As Boolean = False
				' Nothing counts as listed and passes through unchanged.
				If objectValue Is Nothing OrElse _whitelist.Contains(objectValue.GetType) Then
					whitelisted = True
				ElseIf TypeOf objectValue Is IEnumerable(Of Microsoft.SqlServer.Server.SqlDataRecord) Then
					' Special handling for `Structured` params
					' Since they're input via SqlDataRecord enumerables, they should be represented as a CSV of the individual records
					' SqlDataRecord overrides ToString to provide the value of the first record (which may be appropriate in scalar use-cases, but stinks here)
					whitelisted = True
				End If

				Return whitelisted
			End Function

			Private Function ShrinkValue(objectValue As Object) As Object
				' CSV from SqlDataRecord enumerables
				Dim dataRecords As IEnumerable(Of Microsoft.SqlServer.Server.SqlDataRecord) = TryCast(objectValue, IEnumerable(Of Microsoft.SqlServer.Server.SqlDataRecord))
				If Not dataRecords Is Nothing Then
					' A table-valued parameter becomes a CSV of each record's first column. For
					' example, three records whose column 0 holds 1, 2 and 3 produce a CSV of
					' those three values.
					objectValue = dataRecords.ToCsv(Function(ByVal _record As Microsoft.SqlServer.Server.SqlDataRecord) _record(0).ToString)
				End If

				Dim newVal As [Object] = objectValue
				' Ensure that some potentially very large strings are shrunk
				If objectValue IsNot Nothing AndAlso _shrinkTypes.Contains(objectValue.GetType) AndAlso objectValue.ToString.Length > _parameterLoggingMaxLength Then
					newVal = objectValue.ToString.Substring(0, _parameterLoggingMaxLength)
					newVal = String.Format("Parameter value too large, shrunk to {0} chars: {1}", _parameterLoggingMaxLength, newVal)
				End If
				Return newVal
			End Function
		End Class

		''' <summary>
		''' The completion entry is written only on the first call with disposing True; calls from
		''' finalization write nothing.
		''' </summary>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not disposedValue Then
				If disposing Then
					LogGateway?.LogVerbose("Query Complete")
				End If
			End If
			disposedValue = True
		End Sub

#Region "IDisposable Implementation"

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code. Put clean up code in Dispose(disposing As Boolean) above.
			Dispose(True)
			System.GC.SuppressFinalize(Me)
		End Sub

#End Region
	End Class
	''' <summary>
	''' Tags the log entries for one transaction. MarkTransaction hands out a TransactionId-tagged
	''' gateway, and ClearTransaction logs completion and hands back the original gateway.
	''' </summary>
	Public Class SqlTransactionLogger

		Private _originalGateway As ILogGateway
		Private _enrichedGateway As ILogGateway

		Public Sub New(gateway As ILogGateway)
			' Must not be Nothing, because MarkTransaction calls PushProperty on it without a
			' check.
			_originalGateway = gateway
		End Sub

		Public Function MarkTransaction() As ILogGateway
			Dim transactionId As Guid = Guid.NewGuid
			' Each call creates a new TransactionId and replaces the previous enriched gateway.
			_enrichedGateway = _originalGateway.PushProperty("TransactionId", transactionId, False)
			_enrichedGateway.LogDebug("Transaction Start")

			Return _enrichedGateway
		End Function

		Public Function ClearTransaction() As ILogGateway
			' MarkTransaction must run first; otherwise _enrichedGateway is Nothing and this call
			' throws NullReferenceException.
			_enrichedGateway.LogDebug("Transaction Complete")
			Return _originalGateway
		End Function

	End Class

End Namespace
