Option Explicit On
Option Strict On

Imports System.Globalization

Namespace Utility
Public Class DateTime

	Private Const SQL_CULTURE_NEUTRAL_FORMATSTRING As String = "yyyyMMdd HH:mm:ss.fff"
	Private Const SQL_CULTURE_NEUTRAL_DATEONLY_FORMATSTRING As String = "yyyyMMdd"

    Public Shared Function MonthDifference(firstDate As System.DateTime, secondDate As System.DateTime) As Integer
        ' Counts calendar months inclusively and ignores the day. Example: January 2020 to March
        ' 2020 gives (12 - 1 + 1) + (-1 * 12) + 3 = 3. The same month gives 1. A second date in an
        ' earlier month gives zero or less.
        Return (12 - firstDate.Month + 1) + (secondDate.Year - firstDate.Year - 1) * 12 + secondDate.Month
    End Function

    Public Shared Function YearDifference(firstDate As System.DateTime, secondDate As System.DateTime) As Integer
        ' Counts calendar years inclusively: 2020 to 2022 gives 3.
        Return secondDate.Year - firstDate.Year + 1
    End Function

    Public Shared Function Max(firstDate As System.DateTime, secondDate As System.DateTime) As System.DateTime
        If firstDate > secondDate Then
            Return firstDate
        Else
            Return secondDate
        End If
    End Function

    Public Shared Function Min(firstDate As System.DateTime, secondDate As System.DateTime) As System.DateTime
        If firstDate < secondDate Then
            Return firstDate
        Else
            Return secondDate
        End If
    End Function

    ''' <summary>
    ''' Find the number of months that two arbitrary date ranges overlap.
    ''' </summary>
    ''' <param name="startDateOne">The first date range's start date.</param>
    ''' <param name="endDateOne">The first date range's end date.</param>
    ''' <param name="startDateTwo">The second date range's start date.</param>
    ''' <param name="endDateTwo">The second date range's end date.</param>
    ''' <returns>A non-negative integer giving the number of overlapping months.  Returns zero for cases where the date ranges are disjoint.</returns>
    ''' <remarks>Note that so as not to double-count overlapping months, partial and full overlaps are both counted as one, no matter how slight or large.  However, since this function only deals in months, the partial overlap will always be less than a full month so a reference to MonthDifference will always result in 1.</remarks>
    Public Shared Function MonthOverlap(startDateOne As System.DateTime, endDateOne As System.DateTime, startDateTwo As System.DateTime, endDateTwo As System.DateTime) As Integer
        ' The overlap runs from the later start to the earlier end. Ranges that share one month
        ' count as 1. Disjoint ranges give zero or less, which is clamped below.
        Dim intVal As Integer = MonthDifference(Max(startDateOne, startDateTwo), Min(endDateOne, endDateTwo))

        If intVal > 0 Then
            Return intVal
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Calculates the start and end dates of the specified week.
    ''' </summary>
    ''' <param name="rootDate">The root date to consider as the current week.</param>
    ''' <param name="dates">The resultant week's start and end dates.</param>
    ''' <remarks>Combined with GetDateRange, responds with the previous week if called during a Sunday, as the end date is midnight on the Monday following the last day of the week.</remarks>
    Private Shared Sub GetWeekDates(ByVal rootDate As System.DateTime, ByVal dates As System.DateTime())
        ' DayOfWeek numbers Sunday 0 and Monday 1, so only Sunday gives -1. Mapping it to 6 makes
        ' weeks run Monday through Sunday.
        Dim dayOffsetFromMonday As Integer = rootDate.DayOfWeek - DayOfWeek.Monday
        If dayOffsetFromMonday = -1 Then dayOffsetFromMonday = 6
        ' Rebuilding from year, month and day drops the time of day. The range therefore runs from
        ' midnight Monday to the next Monday's midnight, which is exclusive. Example: Wednesday at
        ' 15:30 has offset 2, so the start is Monday two days earlier. The caller's array needs at
        ' least two elements and is filled in place.
        dates(0) = New System.DateTime(rootDate.Year, rootDate.Month, rootDate.Day) - New TimeSpan(dayOffsetFromMonday, 0, 0, 0)
        dates(1) = dates(0) + New TimeSpan(7, 0, 0, 0)
    End Sub

    Public Shared Function GetDateRange(rangeDescriptor As String, useUtc As Boolean) As System.DateTime()
        Return GetDateRange(rangeDescriptor, If(useUtc, System.DateTime.UtcNow, System.DateTime.Now))
    End Function

    ''' <summary>
    ''' Calculates the start and end dates of the current month, week, last week, next week, last seven days, or last 30 days.
    ''' </summary>
    ''' <param name="rangeDescriptor">The range descriptor.</param>
    ''' <returns>An array with starting and ending dates, the end date which may be compared to less than.</returns>
    Public Shared Function GetDateRange(rangeDescriptor As String, nowValue As System.DateTime) As System.DateTime()
        Dim dates(1) As System.DateTime
        Dim now As System.DateTime = nowValue
        ' Matching ignores case. A Nothing descriptor throws NullReferenceException here, not the
        ' ArgumentOutOfRangeException below.
        Select Case rangeDescriptor.ToLower()
            Case "thismonth"
                dates(0) = New System.DateTime(now.Year, now.Month, 1)
                ' Adding one day to the month's last day gives the first of the next month. After
                ' December this rolls into the next year, so the end is exclusive.
                dates(1) = New System.DateTime(now.Year, now.Month, System.DateTime.DaysInMonth(now.Year, now.Month)) + New TimeSpan(1, 0, 0, 0)
            Case "thisweek"
                GetWeekDates(now, dates)
            Case "lastweek"
                GetWeekDates(now - New TimeSpan(7, 0, 0, 0), dates)
            Case "nextweek"
                GetWeekDates(now + New TimeSpan(7, 0, 0, 0), dates)
            Case "last7days"
                ' Unlike the week and month cases, these keep now's time of day, and the end is
                ' now itself.
                dates(0) = now - New TimeSpan(7, 0, 0, 0)
                dates(1) = now
            Case "last30days"
                dates(0) = now - New TimeSpan(30, 0, 0, 0)
                dates(1) = now
            Case Else
                Throw New ArgumentOutOfRangeException("rangeDescriptor", "Valid inputs are 'ThisMonth', 'ThisWeek', 'LastWeek','NextWeek', 'Last7Days', and 'Last30Days'")
        End Select
        Return dates
    End Function

    ''' <summary>
    ''' Translates a month number to the month's name.
    ''' </summary>
    ''' <param name="month">The Integer month.</param>
    ''' <returns>The String month name.</returns>
    ''' <exception cref="ArgumentException">The month value is not between one and twelve.</exception>
    Public Shared Function GetMonthName(month As Integer) As String
        Select Case month
            Case 1
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case 12
                Return "December"
            Case Else
                Throw New ArgumentException("Value '" & month & "' is not a valid month.")
        End Select
    End Function

    ''' <summary>
    ''' This fuction returns the date numerically formatted as yyyyMMdd HH:mm:ss.fff in 24 hours format. This format can be safely used as a criteria in a SQL statement.
    ''' </summary>
    ''' <param name="d">The date value to be converted to the above format</param>
    Public Shared Function ToSqlCultureNeutralString(d As Date) As String
        Return d.ToString(SQL_CULTURE_NEUTRAL_FORMATSTRING, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ToDotNetCultureNeutralString(d As Date) As String
        ' The "u" format writes the value as stored, without converting to UTC. Removing the Z
        ' marker leaves a date and time with no zone.
        Return d.ToString("u").Replace("T", " ").Replace("Z", "").Replace("z", "")
    End Function

    ''' <summary>
    ''' This function parses a SqlCultureNeutralString as created by ToSqlCultureNeutralString() back into a DateTime object. Recognized formats include the entire date-time string, or just the date.
    ''' </summary>
    ''' <param name="s">A String to parse as a DateTime</param>
    ''' <returns>A DateTime object</returns>
    Public Shared Function ParseSqlCultureNeutralString(s As String) As Date
        ' Only the full layout or the date-only layout is accepted, and a date-only string parses
        ' to midnight. Any other text throws FormatException.
        Return System.DateTime.ParseExact(s, New String() {SQL_CULTURE_NEUTRAL_FORMATSTRING, SQL_CULTURE_NEUTRAL_DATEONLY_FORMATSTRING}, CultureInfo.InvariantCulture, DateTimeStyles.None)
    End Function

    Public Shared Function ParseSqlCultureNeutralString(s As String, dateTimeStyles As System.Globalization.DateTimeStyles) As Date
		Return System.DateTime.ParseExact(s, New String() {SQL_CULTURE_NEUTRAL_FORMATSTRING, SQL_CULTURE_NEUTRAL_DATEONLY_FORMATSTRING}, CultureInfo.InvariantCulture, dateTimeStyles)
	End Function

    Public Shared Function ParseSqlCultureNeutralString(ByVal s As String, ByVal toLocalTime As Boolean) As Date
		Dim returnValue As Date = ParseSqlCultureNeutralString(s)
		' The parsed value has Unspecified kind, and ToLocalTime treats that as UTC. The string is
		' therefore taken to be a UTC time.
		If toLocalTime Then returnValue = returnValue.ToLocalTime
		Return returnValue
	End Function

	Public Shared Function IsDateTime(ByVal value As Object) As Boolean
		Return DateTime.IsDateTime(value, System.Globalization.CultureInfo.CurrentCulture)
	End Function

    Public Shared Function IsDateTime(ByVal value As Object, ByVal culture As CultureInfo) As Boolean
        ' Non-string values are tested through ToString, so they pass only if that text parses
        ' under the given culture.
        If value Is Nothing Then
            Return False
        Else
            Dim d As Date
            Return System.DateTime.TryParse(value.ToString(), culture, System.Globalization.DateTimeStyles.None, d)
        End If
    End Function

    Public Shared Function FormatDateStoredAsString(ByVal potentialDate As String, ByVal toLocal As Boolean) As String
        Dim d As System.DateTime
        d = Nothing
        Dim returnValue As String = Nothing
        ' "s" is the sortable yyyy-MM-ddTHH:mm:ss layout. Any other text, including Nothing, goes
        ' to the tagged fallback below.
        If System.DateTime.TryParseExact(potentialDate, "s", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, d) Then
            If toLocal Then d = d.ToLocalTime
            returnValue = d.ToString()
        Else
            ' The text is kept unchanged. It is tagged UTC only when local conversion was asked
            ' for, since it could not be converted.
            returnValue = potentialDate & " [server-specific format used] [" & If(toLocal, "UTC", "") & "]"
        End If
        Return returnValue
    End Function

    Public Shared Function FormatElapsedTime(ByVal beginDateTime As System.DateTime, ByVal endDateTime As System.DateTime) As String
        Dim elapsedTime As TimeSpan = endDateTime - beginDateTime
        Dim returnString As String = String.Empty
        ' Days are folded into the hours, so a 26-hour span reads 26:00:00 instead of wrapping.
        ' Milliseconds are dropped.
        returnString &= (elapsedTime.Days * 24 + elapsedTime.Hours).ToString("00") & ":" & _
            elapsedTime.Minutes.ToString("00") & ":" & elapsedTime.Seconds.ToString("00")
        Return returnString
    End Function
#Region " StringConverter "
	Public Class StringConverter
        Private _useSqlDates As Boolean

        Public Sub New(useSqlDates As Boolean)
            _useSqlDates = useSqlDates
        End Sub

        Public Function Convert(input As System.DateTime) As String
            If _useSqlDates Then
                Return DateTime.ToSqlCultureNeutralString(input)
            Else
                Return DateTime.ToDotNetCultureNeutralString(input)
            End If
        End Function
    End Class
#End Region
#Region " Validator "
	Public Class DateTimeValidator
		Public Shared Function Validate(ByVal text As String, ByVal supportSpecialKeywords As Boolean) As Boolean
			Dim returnValue As Boolean = True
			Try
				' Empty text counts as valid. "@today" also counts, in any case and with
				' surrounding spaces, when keywords are allowed.
				If String.IsNullOrEmpty(text) Then
					returnValue = True
				ElseIf supportSpecialKeywords AndAlso text.ToLower.Trim = "@today" Then
					returnValue = True
				Else
					Dim d As System.DateTime = System.DateTime.Parse(text)
					' 1753-01-01 is the earliest value the SQL Server datetime type holds. Text
					' that cannot be parsed throws inside the Try and yields False.
					If d < New System.DateTime(1753, 1, 1) OrElse d > New System.DateTime(9999, 12, 31) Then
						returnValue = False
					End If
				End If
			Catch ex As Exception
				returnValue = False
			End Try
			Return returnValue
		End Function
	End Class
#End Region
End Class
End Namespace
