' Holds either a relative date token or a concrete DateTime, along with date-only and UTC flags,
' and turns it into a two-element start/end DateTime array through the public GetDateRange. The
' Today token and concrete dates are resolved inline. Every other token is passed by its enum name
' to the private string overload, which uses GetWeekDates for the week-based ranges.
' UpperBoundIsInclusive is true in exactly the cases whose range ends at 23:59:59.997 of a day.
Namespace Query
'Represents a date literal or an enumeration that can be matched against the SQL stack
<Serializable(), System.Runtime.Serialization.DataContract()> _
Public Class DateConstantOperand
    <System.Runtime.Serialization.DataMember()> _
    Private _isDateOnly As Boolean = False
    ''' <summary>
    ''' Defaults to True, and only the DateTime constructors set it to False, so both token
    ''' constructors leave the instance in token mode.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> _
    Private _isToken As Boolean = True
    <System.Runtime.Serialization.DataMember()> _
    Private _isUtc As Boolean
    <System.Runtime.Serialization.DataMember()> _
    Private _token As DateToken
    <System.Runtime.Serialization.DataMember()> _
    Private _dateValue As DateTime

    Public ReadOnly Property IsToken() As Boolean
        Get
            Return _isToken
        End Get
    End Property
#Region " IsDateOnly "
    Public ReadOnly Property IsDateOnly() As Boolean
        Get
            Return _isDateOnly
        End Get
    End Property
#End Region

    Public ReadOnly Property IsUtc() As Boolean
        Get
            Return Me._isUtc
        End Get
    End Property

    ''' <summary>
    ''' True for the Today token and for date-only values, which are the branches ending at
    ''' 23:59:59.997. Other tokens end at a boundary or at the current moment, and exact times end
    ''' 59.997 seconds later.
    ''' </summary>
    Public ReadOnly Property UpperBoundIsInclusive As Boolean
        Get
            If _isToken Then Return _token = DateToken.Today Else Return _isDateOnly
        End Get
    End Property
	
    Public Sub New(ByVal token As DateToken)
        Me.New(token, False)
    End Sub
	
    ''' <summary>
    ''' _isDateOnly stays False and _dateValue keeps its default, because token mode never reads
    ''' either of them.
    ''' </summary>
    Public Sub New(ByVal token As DateToken, ByVal isUtc As Boolean)
        _token = token
        _isUtc = isUtc
    End Sub
    Public Sub New(ByVal d As DateTime, ByVal isDateOnly As Boolean)
        Me.New(d, isDateOnly, False)
    End Sub
    ''' <summary>
    ''' Switches the instance out of token mode, so GetDateRange uses _dateValue and _isDateOnly and
    ''' ignores _token.
    ''' </summary>
    Public Sub New(ByVal d As DateTime, ByVal isDateOnly As Boolean, isUtc As Boolean)
        _isDateOnly = isDateOnly
        _isToken = False
        _dateValue = d
        _isUtc = isUtc
    End Sub

    Public ReadOnly Property DateValue() As DateTime
        Get
            Return _dateValue
        End Get
    End Property



    Public Enum DateToken
        Today
        ThisWeek
        ThisMonth
        NextWeek
        LastWeek
        Last7Days
        Last30Days
        MonthOf
    End Enum


    ''' <summary>
    ''' Matches the lowercased descriptor and returns [start, end]. Week ranges shift the current
    ''' time by plus or minus 7 days and then snap to the week's Monday. Last7Days and Last30Days
    ''' keep the current time of day at both ends.
    ''' </summary>
    Private Function GetDateRange(ByVal rangeDescriptor As String, ByVal useUtc As Boolean) As DateTime()

        Dim dateArray(1) As DateTime
        ' Every case except thismonth uses this value, so useUtc decides whether week and rolling
        ' ranges are taken from UTC or local time.
        Dim now As DateTime = If(useUtc, DateTime.UtcNow, DateTime.Now)

        Select Case rangeDescriptor.ToLower
            Case "thismonth"
                ' The month is always taken from local time and only converted to UTC afterwards,
                ' so useUtc never changes which month is picked.
                Dim localNow As DateTime = DateTime.Now
                dateArray(0) = New DateTime(localNow.Year, localNow.Month, 1)
                ' The last day of the month plus one day is midnight on the first of the next
                ' month. For example, February 2024 has 29 days, so the range runs from Feb 1
                ' 00:00 to Mar 1 00:00.
                dateArray(1) = New DateTime(localNow.Year, localNow.Month, DateTime.DaysInMonth(localNow.Year, localNow.Month)) + New TimeSpan(1, 0, 0, 0)
                If useUtc Then
                    dateArray(0) = dateArray(0).ToUniversalTime()
                    dateArray(1) = dateArray(1).ToUniversalTime()
                End If
            Case "thisweek"
                GetWeekDates(now, dateArray)
            Case "lastweek"
                GetWeekDates(now - New TimeSpan(7, 0, 0, 0), dateArray)
            Case "nextweek"
                GetWeekDates(now + New TimeSpan(7, 0, 0, 0), dateArray)
            Case "last7days"
                dateArray(0) = now - New TimeSpan(7, 0, 0, 0)
                dateArray(1) = now
            Case "last30days"
                dateArray(0) = now - New TimeSpan(30, 0, 0, 0)
                dateArray(1) = now
            Case Else
                ' Any name outside these six cases ends up here, including a token name that has
                ' no case of its own.
                Throw New ArgumentOutOfRangeException("rangeDescriptor", "Valid inputs are 'ThisMonth', 'ThisWeek', 'LastWeek','NextWeek', 'Last7Days', and 'Last30Days'")
        End Select

        Return dateArray
    End Function

    ''' <summary>
    ''' Writes into the caller's array in place, with weeks starting on Monday. DayOfWeek counts
    ''' Sunday as 0, so subtracting 1 gives -1 for Sunday, which is remapped to 6. Wednesday (3)
    ''' becomes 2, so the start is the Monday two days earlier at midnight and the end is the next
    ''' Monday at midnight.
    ''' </summary>
    Private Sub GetWeekDates(ByVal rootDate As DateTime, ByVal dates() As DateTime)

        Dim dayOfWeek As Integer = rootDate.DayOfWeek - 1
        If dayOfWeek = -1 Then
            dayOfWeek = 6
        End If
        dates(0) = New DateTime(rootDate.Year, rootDate.Month, rootDate.Day) - New TimeSpan(dayOfWeek, 0, 0, 0)
        dates(1) = dates(0) + New TimeSpan(7, 0, 0, 0)

    End Sub

    ''' <summary>
    ''' Today yields local midnight to 23:59:59.997, converted to UTC when useUtc is set. A
    ''' date-only value yields the same whole-day span for its calendar day. A non-date-only value
    ''' yields a window just under a minute long.
    ''' </summary>
    Public Function GetDateRange(ByVal useUtc As Boolean) As DateTime()
        Dim dRange As DateTime()
        Dim baseDate As DateTime = DateTime.Now
        If Me._isToken Then
            Select Case Me._token
                Case DateToken.Today
                    Dim dt As DateTime = New DateTime(baseDate.Year, baseDate.Month, baseDate.Day, 0, 0, 0)
                    Dim dt2 As DateTime = New DateTime(baseDate.Year, baseDate.Month, baseDate.Day, 23, 59, 59, 997)
                    If (useUtc) Then
                        dt = TimeZone.CurrentTimeZone.ToUniversalTime(dt)
                        dt2 = TimeZone.CurrentTimeZone.ToUniversalTime(dt2)
                    End If
                    dRange = New DateTime() {dt, dt2}
                Case Else
                    dRange = Me.GetDateRange(Me._token.ToString(), useUtc)
            End Select
        Else
            If Me._isDateOnly Then

                If useUtc Then
                    ' With useUtc, the stored value is treated as UTC and moved to local time to
                    ' pick the calendar day. That local day's bounds are then converted back to
                    ' UTC.
                    Dim utcDate As DateTime = TimeZone.CurrentTimeZone.ToLocalTime(Me._dateValue)
                    Dim dt = New DateTime(utcDate.Year, utcDate.Month, utcDate.Day, 0, 0, 0)
                    Dim dt2 = New DateTime(utcDate.Year, utcDate.Month, utcDate.Day, 23, 59, 59, 997)
                    dt = TimeZone.CurrentTimeZone.ToUniversalTime(dt)
                    dt2 = TimeZone.CurrentTimeZone.ToUniversalTime(dt2)
                    dRange = New DateTime() {dt, dt2}
                Else
                    Dim dt As DateTime = New DateTime(Me._dateValue.Year, Me._dateValue.Month, Me._dateValue.Day, 0, 0, 0)
                    Dim dt2 As DateTime = New DateTime(Me._dateValue.Year, Me._dateValue.Month, Me._dateValue.Day, 23, 59, 59, 997)
                    dRange = New DateTime() {dt, dt2}
                End If

            Else
                ' Rebuilds the value down to the millisecond, which drops sub-millisecond ticks.
                ' useUtc has no effect in this branch. For example, 10:15:30.000 gives a range
                ' ending at 10:16:29.997.
                Dim dt As DateTime = New DateTime(Me._dateValue.Year, Me._dateValue.Month, Me._dateValue.Day, Me._dateValue.Hour, Me._dateValue.Minute, Me._dateValue.Second, Me._dateValue.Millisecond)
                Dim dt2 As DateTime = dt + New TimeSpan(0, 0, 0, 59, 997)
                dRange = New DateTime() {dt, dt2}
            End If

        End If

        Return dRange
    End Function
End Class
End Namespace
