''' <summary>
''' This class serves as a wrapper around the standard .NET System.DateTime methods.  These methods are done as non-shared members
''' so the default instance can be injected and overridden during testing.
''' </summary>
''' <remarks>Methods can be added to this class without limitation (as long as the signatures match the corresponding methods in the .NET DateTime class)
''' but at this time all methods have not been implemented.</remarks>
Public Class DateTimeHelper
	Implements IDateTimeHelper

	''' <summary>
	''' Returns local server time, not UTC.
	''' </summary>
	Public Function Now() As Date Implements IDateTimeHelper.Now
		Return DateTime.Now
	End Function
End Class
