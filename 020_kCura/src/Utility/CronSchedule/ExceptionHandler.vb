Namespace Utility.CronSchedule
	''' <summary>
	''' A callback used when the creation of an exception is necessary, but no information is given to the library for
	''' the best policy to take - e.g. failing or continuing execution.
	''' </summary>
	''' <param name="e">The exception that was produced.</param>
	Public Delegate Sub ExceptionHandler(ByVal e As Exception)
End Namespace
