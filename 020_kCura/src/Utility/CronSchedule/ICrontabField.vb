Namespace Utility.CronSchedule
	''' <summary>
	''' The object model for a cron schedule field.  This is used to interpret the cron strings.
	''' </summary>
	Public Interface ICrontabField
		''' <summary>
		''' Gets the starting valid value that is acceptable within this field.  This is not always zero or one depending on the
		''' field and cron implementation.
		''' </summary>
		''' <returns>The inclusive lower bound of the values acceptable in this field.</returns>
		Function GetFirst() As Integer
		''' <summary>
		''' Gets the next valid value within the field from the <paramref name="start"/>.
		''' </summary>
		''' <param name="start">The item to start at.</param>
		''' <returns>The next valid value to run the job.</returns>
		Function [NextField](ByVal [start] As Integer) As Integer
		''' <summary>
		''' Determines whether the value is allowed within this field.
		''' </summary>
		''' <param name="value">The value to test.</param>
		''' <returns><c>true</c> if the value is valid, otherwise <c>false</c>.</returns>
		Function Contains(ByVal value As Integer) As Boolean
	End Interface
End Namespace
