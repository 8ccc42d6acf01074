Imports System.Threading

Namespace Data.RowDataGateway.Utility
	''' <summary>
	''' Wraps a call in a retry or a failover and hands back the wrapped call, so layers can be
	''' stacked.
	''' </summary>
	Public NotInheritable Class FluentRetryHelper

		Private Sub New()
		End Sub

		''' <summary>
		''' A failure that checkToFailover accepts runs failoverLogic instead.
		''' </summary>
		Public Shared Function WrapWithFailover(Of T)(baseLogic As Func(Of T), failoverLogic As Func(Of T), checkToFailover As Func(Of Exception, Boolean)) As Func(Of T)
			Return Function()
					   Try
						   Return baseLogic()
					   Catch ex As Exception When checkToFailover(ex)
						   Return failoverLogic()
					   End Try
				   End Function
		End Function

		Public Shared Function WrapWithFailoverAsync(Of T)(baseLogic As Func(Of Task(Of T)), failoverLogic As Func(Of Task(Of T)), checkToFailover As Func(Of Exception, Boolean), cancellationToken As CancellationToken) As Func(Of Task(Of T))
			Return Async Function()
					   Try
						   Return Await baseLogic()
					   Catch ex As Exception When checkToFailover(ex)
					   End Try
					   cancellationToken.ThrowIfCancellationRequested()
					   Return Await failoverLogic()
				   End Function
		End Function

		''' <summary>
		''' Tries up to retries() times in all, waiting waitLogic(try) between tries, while
		''' retryLogic accepts the failure; then throws what exceptionAggregator makes of the last
		''' failure and the earlier ones.
		''' </summary>
		Public Shared Function WrapWithBasicRetry(Of T)(baseLogic As Func(Of T), retries As Func(Of Int32), retryLogic As Func(Of Exception, Boolean), exceptionAggregator As Func(Of Exception, IEnumerable(Of Exception), Exception), waitLogic As Func(Of Int32, TimeSpan)) As Func(Of T)
			Return Function()
					   Dim earlier As New List(Of Exception)
					   Dim attempt As Int32 = 0
					   Do
						   attempt += 1
						   Try
							   Return baseLogic()
						   Catch ex As Exception
							   If attempt >= retries() OrElse Not retryLogic(ex) Then Throw exceptionAggregator(ex, earlier)
							   earlier.Add(ex)
						   End Try
						   Thread.Sleep(waitLogic(attempt))
					   Loop
				   End Function
		End Function

	End Class
End Namespace
