Namespace Utility.CronSchedule
	''' <summary>
	''' A callback used when the creation of an exception is necessary.
	''' </summary>
	''' <returns>the exception that has been created but not necessarily thrown.</returns>
	Public Delegate Function ExceptionProvider() As System.Exception
End Namespace
