' Contract for logging retry setup and each retry attempt.
Namespace Utility
Public Interface IRetryLogger

	Sub LogInit(ByVal retryAttempts As Integer, ByVal waitTime As Integer)
	Sub LogRetry(retryableException As Exception, attemptNumber As Integer, waitTime As Integer)

End Interface
End Namespace
