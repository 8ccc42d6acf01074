' Wraps a query delegate in layers of SQL failure handling and then runs it. Each policy method
' replaces _queryLogic with a wrapper around the current one, so the last method called becomes
' the outermost layer. The _types flags keep any policy from being applied twice. Retry layers
' count attempts in a captured local and log through the optional SqlExecutionLogger, reading
' tries and waits from the injected delegates whenever they are needed. Exhausted retries surface
' as a RetryPolicyException that later predicates look through and RunQuery finally strips off.
Imports System.Data.SqlClient

Namespace Data.RowDataGateway
	Public Class QueryRetryPolicy(Of T)
		''' <summary>
		''' Not ReadOnly because every policy method replaces it with a wrapper around its previous
		''' value.
		''' </summary>
		Private _queryLogic As Func(Of T)
		Private ReadOnly _logger As Logging.SqlExecutionLogger
		Private ReadOnly _deadlockRetries As Func(Of Int32)
		Private ReadOnly _deadlockWaitMillis As Func(Of Int32)
		Private ReadOnly _timeoutRetries As Func(Of Int32)
		Private ReadOnly _timeoutBaseWaitMillis As Func(Of Int32)
		Private ReadOnly _transientRetries As Func(Of Int32)
		Private ReadOnly _transientWaitMillis As Func(Of Int32)
		''' <summary>
		''' Yields the factor that scales each exponential backoff wait; the default source gives
		''' values in [0, 1).
		''' </summary>
		Private ReadOnly _random As Func(Of Double)
		Private _types As QueryPolicyType = QueryPolicyType.None

		''' <summary>
		''' One Random is created per policy and captured by the returned lambda, so successive
		''' waits draw from the same sequence.
		''' </summary>
		Private Shared Function GetRandomnessSource() As Func(Of Double)
			Dim random As New Random()
			Return Function() random.NextDouble()
		End Function

		''' <summary>
		''' Tries and waits come from Config, read each time a failure is classified.
		''' </summary>
		Public Sub New(queryLogic As Func(Of T), logger As Logging.SqlExecutionLogger)
			' The timeout try count and base wait are shared by both the command timeout and the
			' connect timeout policies.
			Me.New(queryLogic, logger, Function() Config.NumberOfTriesOnDeadlock, Function() Config.DeadlockWaitDurationMilliseconds, Function() Config.NumberOfTriesOnTimeout, Function() Config.TimeoutBaseWaitDurationMilliseconds, Function() Config.NumberOfTriesOnAzureSqlTransientError, Function() Config.AzureSqlTransientErrorWaitDurationMilliseconds)
		End Sub

		Public Sub New(queryLogic As Func(Of T), logger As Logging.SqlExecutionLogger, deadlockRetries As Func(Of Int32), deadlockWaitMillis As Func(Of Int32), timeoutRetries As Func(Of Int32), timeoutBaseWaitMillis As Func(Of Int32), transientRetries As Func(Of Int32), transientWaitMillis As Func(Of Int32))
			Me.New(queryLogic, logger, deadlockRetries, deadlockWaitMillis, timeoutRetries, timeoutBaseWaitMillis, transientRetries, transientWaitMillis, GetRandomnessSource())
		End Sub

		''' <summary>
		''' Accepting the randomness source lets a caller fix the jitter factor; for example, a
		''' source returning 1 makes every backoff wait equal to its full interval.
		''' </summary>
		Public Sub New(queryLogic As Func(Of T), logger As Logging.SqlExecutionLogger, deadlockRetries As Func(Of Int32), deadlockWaitMillis As Func(Of Int32), timeoutRetries As Func(Of Int32), timeoutBaseWaitMillis As Func(Of Int32), transientRetries As Func(Of Int32), transientWaitMillis As Func(Of Int32), randomnessSource As Func(Of Double))
			_queryLogic = queryLogic
			_logger = logger
			_deadlockRetries = deadlockRetries
			_deadlockWaitMillis = deadlockWaitMillis
			_timeoutRetries = timeoutRetries
			_timeoutBaseWaitMillis = timeoutBaseWaitMillis
			_transientRetries = transientRetries
			_transientWaitMillis = transientWaitMillis
			_random = randomnessSource
		End Sub

		Public Sub OnAnyException(handler As Action)
			If Not _types.HasFlag(QueryPolicyType.OnAny) Then
				' The check runs the handler for whichever exception reaches this layer and
				' answers False, so the handler acts only as a side effect and this layer
				' substitutes no value.
				_queryLogic = Failover(
					_queryLogic,
					Function() Nothing, ' no value to return
					Function(ex)
						' this handler will always be evaluated with a triggering any exception; there is no real need to implement any other logic here
						handler()
						Return False
					End Function
				)
				_types = _types Or QueryPolicyType.OnAny
			End If
		End Sub

		Public Sub ReturnValueOnCancellation(defaultValue As T)
			If Not _types.HasFlag(QueryPolicyType.Cancellation) Then
				' Only exceptions that Helper.IsCancelledEvent recognises, possibly wrapped in a
				' RetryPolicyException, make this layer return defaultValue instead.
				_queryLogic = Failover(
					_queryLogic,
					Function() defaultValue,
					AddressOf IsCancelledEvent
				)
				_types = _types Or QueryPolicyType.Cancellation
			End If
		End Sub

		Public Sub RetryWithoutHashJoin(originalQueryText As String, retryQuery As System.Func(Of String, T))
			If Not _types.HasFlag(QueryPolicyType.HashJoin) Then
				' String.Replace is case-sensitive, so only the exact lowercase hint text is
				' removed before retryQuery runs the rewritten query.
				_queryLogic = Failover(
					_queryLogic,
					Function() retryQuery(originalQueryText.Replace("option (hash join)", String.Empty)),
					AddressOf IsQueryHintError
				)
				_types = _types Or QueryPolicyType.HashJoin
			End If
		End Sub

		Protected Overridable Function Failover(baseLogic As System.Func(Of T), failoverLogic As Func(Of T), checkToFailover As Func(Of Exception, Boolean)) As System.Func(Of T)
			Return Utility.FluentRetryHelper.WrapWithFailover(baseLogic, failoverLogic, checkToFailover)
		End Function

		Public Sub RetryOnDeadlock()
			If Not _types.HasFlag(QueryPolicyType.Deadlock) Then
				' The counter lives in the closure, so it keeps climbing across later RunQuery
				' calls on the same policy; it only feeds the logged try number.
				Dim tries = 0
				_queryLogic = Retry(_queryLogic, _deadlockRetries, Function(ex) IsDeadLockError(ex, tries), AddressOf WrapAndCombineExceptions, AddressOf GetDeadlockWaitTime)
				_types = _types Or QueryPolicyType.Deadlock
			End If
		End Sub

		Public Sub RetryOnAzureSqlTransientError()
			If Not _types.HasFlag(QueryPolicyType.AzureSqlTransientError) Then
				Dim tries = 0
				_queryLogic = Retry(_queryLogic, _transientRetries, Function(ex) IsAzureSqlTransientError(ex, tries), AddressOf WrapAndCombineExceptions, AddressOf GetAzureSqlTransientWaitTime)
				_types = _types Or QueryPolicyType.AzureSqlTransientError
			End If
		End Sub

		Public Sub RetryOnTimeout()
			If Not _types.HasFlag(QueryPolicyType.CommandTimeout) Then
				Dim tries = 0
				_queryLogic = Retry(_queryLogic, _timeoutRetries, Function(ex) IsCommandTimeoutError(ex, tries), AddressOf WrapAndCombineExceptions, AddressOf GetTimeoutWaitTime)
				_types = _types Or QueryPolicyType.CommandTimeout
			End If
		End Sub

		Public Sub RetryOnConnectTimeout()
			If Not _types.HasFlag(QueryPolicyType.ConnectTimeout) Then
				Dim tries = 0
				' Connect timeouts reuse the timeout try count and backoff, and through
				' IsConnectTimeoutError they also cover a pool connection timeout.
				_queryLogic = Retry(_queryLogic, _timeoutRetries, Function(ex) IsConnectTimeoutError(ex, tries), AddressOf WrapAndCombineExceptions, AddressOf GetTimeoutWaitTime)
				_types = _types Or QueryPolicyType.ConnectTimeout
			End If
		End Sub

		Protected Overridable Function Retry(baseLogic As System.Func(Of T), retries As Func(Of Int32), retryLogic As Func(Of Exception, Boolean), exceptionAggregator As Func(Of Exception, IEnumerable(Of Exception), Exception), waitLogic As Func(Of Int32, TimeSpan)) As System.Func(Of T)
			Return Utility.FluentRetryHelper.WrapWithBasicRetry(baseLogic, retries, retryLogic, exceptionAggregator, waitLogic)
		End Function

		Public Overridable Function RunQuery() As T
			' The unwrap is applied outside every layer, so callers see the combined exception
			' rather than the internal RetryPolicyException.
			Return UnwrapRetryException(_queryLogic).Invoke()
		End Function

		Protected Overridable Function UnwrapRetryException(logic As System.Func(Of T)) As System.Func(Of T)
			Return Function()
					   Try
						   Return logic.Invoke()
					   Catch ex As RetryPolicyException
						   Throw ex.InnerException
					   End Try
				   End Function
		End Function

		Private Enum TimeoutType
			ConnectionPoolTimeout
			ConnectTimeout
			CommandTimeout
		End Enum
		''' <summary>
		''' Returns Nothing when the exception is none of the three timeouts; an execution timeout
		''' is checked first, so it wins if more than one helper would match.
		''' </summary>
		Private Function GetTimeoutType(ex As Exception) As TimeoutType?
			Dim result As TimeoutType?
			If Helper.IsExecutionTimeout(ex) Then
				result = TimeoutType.CommandTimeout
			ElseIf Helper.IsConnectionTimeout(ex) Then
				result = TimeoutType.ConnectTimeout
			ElseIf TypeOf ex Is InvalidOperationException AndAlso
				ex.Message.Contains("Timeout expired. The timeout period elapsed prior to obtaining a connection from the pool. This may have occurred because all pooled connections were in use and max pool size was reached.") Then
				result = TimeoutType.ConnectionPoolTimeout
			End If
			Return result
		End Function

		Private Function IsCommandTimeoutError(ex As Exception, ByRef numberOfTries As Int32) As Boolean
			Return IsTimeoutError(ex, True, numberOfTries)
		End Function
		Private Function IsConnectTimeoutError(ex As Exception, ByRef numberOfTries As Int32) As Boolean
			Return IsTimeoutError(ex, False, numberOfTries)
		End Function

		Private Function IsTimeoutError(ex As Exception, filterForCommandTimeout As Boolean, ByRef numberOfTries As Int32) As Boolean
			' Exhausted inner retry layers throw a RetryPolicyException, so the real exception is
			' examined through it.
			ex = If(TypeOf ex Is RetryPolicyException, ex.InnerException, ex)
			Dim toType = GetTimeoutType(ex)
			' With the filter True only a command timeout matches; with False a connect or pool
			' timeout matches, which keeps the two timeout policies disjoint.
			Dim result = toType.HasValue AndAlso filterForCommandTimeout = (toType.Value = TimeoutType.CommandTimeout)
			If result Then
				' Reading both settings inside the Try means a setting that cannot be read turns
				' the failure into one that is not retried.
				Try
					Dim retries = _timeoutRetries.Invoke()
					' The wait value is read only to check that it can be obtained; its result is
					' discarded here.
					_timeoutBaseWaitMillis.Invoke()
					numberOfTries += 1
					_logger?.LogTimeoutRetryEvent(ex, toType.Value.ToString(), numberOfTries, retries)
				Catch
					result = False
				End Try
			End If
			Return result
		End Function

		Private Function IsDeadLockError(ex As Exception, ByRef numberOfTries As Int32) As Boolean
			ex = If(TypeOf ex Is RetryPolicyException, ex.InnerException, ex)
			Dim result = Helper.IsDeadLock(ex)
			If result Then
				Try
					Dim tries = _deadlockRetries.Invoke()
					_deadlockWaitMillis.Invoke()
					numberOfTries += 1
					' The cast runs inside the Try, so a deadlock reported by something other than
					' a SqlException is simply not retried instead of throwing.
					_logger?.LogDeadlockEvent(DirectCast(ex, SqlException), numberOfTries, tries)
				Catch
					result = False
				End Try
			End If
			Return result
		End Function

		Private Function IsAzureSqlTransientError(ex As Exception, ByRef numberOfTries As Int32) As Boolean
			ex = If(TypeOf ex Is RetryPolicyException, ex.InnerException, ex)
			Dim result = Helper.IsAzureSqlTransientError(ex)
			If result Then
				Try
					Dim retries = _transientRetries.Invoke()
					_transientWaitMillis.Invoke()
					numberOfTries += 1
					_logger?.LogAzureSqlTransientEvent(DirectCast(ex, SQLException), numberOfTries, retries)
				Catch
					result = False
				End Try
			End If
			Return result
		End Function


		Private Function IsCancelledEvent(ex As Exception) As Boolean
			ex = If(TypeOf ex Is RetryPolicyException, ex.InnerException, ex)
			Dim result = Helper.IsCancelledEvent(ex)
			If result Then
				_logger?.LogCancelledEvent(ex)
			End If
			Return result
		End Function

		Private Function IsQueryHintError(ex As Exception) As Boolean
			ex = If(TypeOf ex Is RetryPolicyException, ex.InnerException, ex)
			Dim result = Helper.IsQueryHintError(ex)
			If result Then
				_logger?.LogQueryHintRetry(ex)
			End If
			Return result
		End Function

		Private Function GetTimeoutWaitTime(currentTry As Int32) As TimeSpan
			Return GetExponentialBackoffTime(currentTry, _timeoutBaseWaitMillis.Invoke())
		End Function

		Private Function GetDeadlockWaitTime(currentTry As Int32) As TimeSpan
			Return GetExponentialBackoffTime(currentTry, _deadlockWaitMillis.Invoke())
		End Function

		Private Function GetExponentialBackoffTime(currentTry As Int32, initialMilliseconds As Int32) As TimeSpan
			' Because 2 ^ yields a Double, intervalMs is a Double. The interval doubles per try
			' after the first: a 100 ms base gives 100, 100, 200 and 400 ms for tries 0 to 3.
			Dim intervalMs = initialMilliseconds * (2 ^ Math.Max(currentTry - 1, 0)) 'documentation: 2^currentTry, but that isn't necessary
			' This is full jitter: the wait is a uniform fraction of the interval, so a random
			' 0.25 on a 400 ms interval waits 100 ms.
			Return TimeSpan.FromMilliseconds(_random.Invoke() * intervalMs)
		End Function
		Private Function GetAzureSqlTransientWaitTime(currentTry As Int32) As TimeSpan
			' Transient errors wait a fixed time on every try, with no backoff or jitter.
			Return TimeSpan.FromMilliseconds(_transientWaitMillis.Invoke())
		End Function

		Private Function WrapAndCombineExceptions(finalException As Exception, otherExceptions As IEnumerable(Of Exception)) As Exception
			finalException = If(TypeOf finalException Is RetryPolicyException, finalException.InnerException, finalException)
			' Wrapping the combined exception marks it as already handled by a retry layer, so
			' outer predicates unwrap it and RunQuery rethrows its inner exception.
			Return New RetryPolicyException(Helper.CombineExceptions(finalException, otherExceptions))
		End Function

		Protected Class RetryPolicyException
			Inherits Exception
			Public Sub New(ex As Exception)
				MyBase.New(String.Empty, ex)
			End Sub
		End Class

		''' <summary>
		''' Each policy has its own bit, so the flags record every applied policy at once.
		''' </summary>
		<Flags()>
		Private Enum QueryPolicyType
			None = &H00
			HashJoin = &H01
			Deadlock = &H02
			CommandTimeout = &H04
			ConnectTimeout = &H08
			Cancellation = &H10
			AzureSqlTransientError = &H20
			OnAny = &H40
		End Enum
	End Class
End Namespace
