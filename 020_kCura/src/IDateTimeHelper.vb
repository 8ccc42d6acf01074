''' <summary>
''' Contract supplying the current time, so callers can substitute their own clock.
''' </summary>
Public Interface IDateTimeHelper
	Function Now() As DateTime
End Interface
