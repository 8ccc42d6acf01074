Namespace Utility.CronSchedule
	''' <summary>
	''' Represents a field of a cron schedule.
	''' </summary>
	<Serializable()> _
	Public Enum CrontabFieldKind

		''' <summary>
		''' The minutes of the hour (0-59).
		''' </summary>
		Minute
		''' <summary>
		''' The hour of the day (0-23).
		''' </summary>
		Hour
		''' <summary>
		''' The day of the month (1-31).
		''' </summary>
		Day
		''' <summary>
		''' The month of the year (1-12).
		''' </summary>
		Month
		''' <summary>
		''' The day of the week (0-6).
		''' </summary>
		DayOfWeek

	End Enum
End Namespace
