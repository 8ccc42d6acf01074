Imports System.Threading

Namespace Data.RowDataGateway.Utility
	''' <summary>
	''' Runs a task-returning call until it succeeds, a failure is not retryable, or the tries run
	''' out. retries gives the whole number of tries.
	''' </summary>
	Public NotInheritable Class RetryHelper

		Private Sub New()
		End Sub

		Public Shared Async Function BasicRetryAsync(Of T)(baseLogic As Func(Of Task(Of T)), retries As Func(Of Int32), retryLogic As Func(Of Exception, Boolean), exceptionAggregator As Func(Of Exception, IEnumerable(Of Exception), Exception), waitLogic As Func(Of Int32, TimeSpan), cancellationToken As CancellationToken) As Task(Of T)
			Dim earlier As New List(Of Exception)
			Dim attempt As Int32 = 0
			Do
				attempt += 1
				Dim failure As Exception
				Try
					Return Await baseLogic()
				Catch ex As Exception
					failure = ex
				End Try
				If attempt >= retries() OrElse Not retryLogic(failure) Then Throw exceptionAggregator(failure, earlier)
				earlier.Add(failure)
				Await Task.Delay(waitLogic(attempt), cancellationToken)
			Loop
		End Function

	End Class
End Namespace
