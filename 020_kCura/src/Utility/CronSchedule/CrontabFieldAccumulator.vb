Namespace Utility.CronSchedule
	''' <summary>
	''' A callback used when iterating over values within a cron field.
	''' </summary>
	''' <param name="start">    The item in the list to start at.  Inclusive. </param>
	''' <param name="end">      The item in the list to end at.  Inclusive. </param>
	''' <param name="interval"> The amount to increment the next item from the previous. </param>
	''' <param name="onError">  An optional handler for an exception. </param>
	''' <returns></returns>
	Public Delegate Function CrontabFieldAccumulator(ByVal start As Integer, ByVal [end] As Integer, ByVal interval As Integer, ByVal onError As ExceptionHandler) As ExceptionProvider

End Namespace
