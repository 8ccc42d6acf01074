' Adapts the synchronous QueryRetryPolicy to queries that return Task(Of T). The base class is
' built over Task(Of T), and the three overrides replace its wrapping steps with async versions
' from FluentRetryHelper and RetryHelper. Each of those versions gets the cancellation token
' captured at construction. The token stays fixed for the life of the policy.
Imports System.Threading
Imports kCura.Data.RowDataGateway.Logging
Imports kCura.Data.RowDataGateway.Utility

Namespace Data.RowDataGateway.Async
	''' <summary>
	''' This encapsulates an Async strategy for appling retry logic to Asyncronous parameterized functions
	''' Users should use the <see cref="QueryRetryPolicy{T}"></see> methods to perfrom query executions with encapsulated retry logic
	''' </summary>
	''' <typeparam name="T">The type expected as the result of the query</typeparam>
	''' <remarks></remarks>
	Public Class AsyncQueryRetryPolicy(Of T)
		Inherits QueryRetryPolicy(Of Task(Of T))

		Private ReadOnly _cancellationToken As CancellationToken

		''' <summary>
		''' Leaves retry counts and wait times to the base constructor's two-argument overload.
		''' </summary>
		Public Sub New(ByVal queryLogic As Func(Of Task(Of T)), ByVal cancellationToken As CancellationToken, ByVal logger As SqlExecutionLogger)
			MyBase.New(queryLogic, logger)
			_cancellationToken = cancellationToken
		End Sub

		Public Sub New(ByVal queryLogic As Func(Of Task(Of T)), ByVal cancellationToken As CancellationToken, ByVal logger As SqlExecutionLogger, ByVal deadlockRetries As Integer, ByVal deadlockWaitMillis As Integer, ByVal timeoutRetries As Integer, ByVal timeoutBaseWaitMillis As Integer, ByVal transientRetries As Integer, ByVal transientWaitMillis As Integer)
			' The base class takes Func(Of Integer) settings, so each fixed integer is wrapped in
			' a lambda that returns the same value on every call.
			MyBase.New(queryLogic, logger, Function() deadlockRetries, Function() deadlockWaitMillis, Function() timeoutRetries, Function() timeoutBaseWaitMillis, Function() transientRetries, Function() transientWaitMillis)
			_cancellationToken = cancellationToken
		End Sub

		Protected Overrides Function Failover(ByVal baseLogic As Func(Of Task(Of T)), ByVal failoverLogic As Func(Of Task(Of T)), ByVal checkToFailover As Func(Of Exception, Boolean)) As Func(Of Task(Of T))
			Return FluentRetryHelper.WrapWithFailoverAsync(baseLogic, failoverLogic, checkToFailover, _cancellationToken)
		End Function

		Protected Overrides Function Retry(ByVal baseLogic As Func(Of Task(Of T)), ByVal retries As Func(Of Integer), ByVal retryLogic As Func(Of Exception, Boolean), ByVal exceptionAggregator As Func(Of Exception, IEnumerable(Of Exception), Exception), ByVal waitLogic As Func(Of Integer, TimeSpan)) As Func(Of Task(Of T))
			' Returns a lambda, so the async retry loop starts only when the returned function is
			' invoked, not when the policy is composed.
			Return Function() As Task(Of T)
				Return RetryHelper.BasicRetryAsync(baseLogic, retries, retryLogic, exceptionAggregator, waitLogic, _cancellationToken)
			End Function
		End Function

		Protected Overrides Function UnwrapRetryException(ByVal logic As Func(Of Task(Of T))) As Func(Of Task(Of T))
			' Being Async lets the awaited task's fault be caught here, so callers get the
			' RetryPolicyException's inner exception instead of the wrapper.
			Return Async Function() As Task(Of T)
				Try
					Return Await logic()
				Catch ex As RetryPolicyException
					Throw ex.InnerException
				End Try
			End Function
		End Function

	End Class



End Namespace
