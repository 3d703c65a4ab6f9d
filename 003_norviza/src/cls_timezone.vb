''' <summary>
''' Snapshot of the local time zone, taken when constructed or when Init is called. The properties
''' return the stored values and never refresh on their own.
''' </summary>
Public Class cls_timezone
    Private dy_dtCurrentUTC As DateTime
    Private dy_iCurrentOffset As Integer
    Private dy_dtCurrentTimeZone As TimeZone
    Private dy_bPCIsDaylightSavingTimeActive As Boolean
    Private dy_bPCDaylightSavingTimeIsSet As Boolean
    Private dy_sCurTimeZoneName As String
    Private dy_dtDaylightStart As DateTime
    Private dy_dtDaylightEnd As DateTime
    Private dy_iDaylightDelta As Integer
    Public Sub New()
        Call sub_GetCurrentTimeZone()
    End Sub
    ''' <summary>
    ''' Re-reads the zone, for example after the system time zone has been changed.
    ''' </summary>
    Public Sub Init()
        Call sub_GetCurrentTimeZone()
    End Sub
    Public ReadOnly Property GetPCCurrentUTC_DateTime As DateTime
        Get
            GetPCCurrentUTC_DateTime = dy_dtCurrentUTC
        End Get
    End Property
    Public ReadOnly Property GetPCCurrentUTCOffset As Integer
        Get
            GetPCCurrentUTCOffset = dy_iCurrentOffset
        End Get
    End Property
    Public ReadOnly Property GetPCCurrentTimeZone As TimeZone
        Get
            GetPCCurrentTimeZone = dy_dtCurrentTimeZone
        End Get
    End Property
    Public ReadOnly Property GetPCIsDaylightSavingTimeActive As Boolean
        Get
            GetPCIsDaylightSavingTimeActive = dy_bPCIsDaylightSavingTimeActive
        End Get
    End Property
    Public ReadOnly Property GetPCDaylightSavingTimeIsSet As Boolean
        Get
            GetPCDaylightSavingTimeIsSet = dy_bPCDaylightSavingTimeIsSet
        End Get
    End Property
    Public ReadOnly Property GetPCCurrentTimeZoneName As String
        Get
            GetPCCurrentTimeZoneName = dy_sCurTimeZoneName
        End Get
    End Property
    Public ReadOnly Property GetPCDaylightStart_DateTime As DateTime
        Get
            GetPCDaylightStart_DateTime = dy_dtDaylightStart
        End Get
    End Property
    Public ReadOnly Property GetPCDaylightEnd_DateTime As DateTime
        Get
            GetPCDaylightEnd_DateTime = dy_dtDaylightEnd
        End Get
    End Property
    Public ReadOnly Property GetPCDaylightDelta As Integer
        Get
            GetPCDaylightDelta = dy_iDaylightDelta
        End Get
    End Property
    Public Sub sub_GetCurrentTimeZone()
        With TimeZone.CurrentTimeZone
            dy_dtCurrentTimeZone = TimeZone.CurrentTimeZone
            dy_sCurTimeZoneName = .StandardName
            dy_bPCIsDaylightSavingTimeActive = .IsDaylightSavingTime(DateTime.Now)
            dy_dtCurrentUTC = .ToUniversalTime(DateTime.Now)
            ' TotalMinutes is a Double, so it is converted to Integer on assignment. A zone at
            ' UTC+2 gives 120 here.
            dy_iCurrentOffset = .GetUtcOffset(DateTime.Now).TotalMinutes()
            ' Example: UTC+2 is stored as -120 and UTC-5 as 300.
            dy_iCurrentOffset = dy_iCurrentOffset * -1 'Correct to *-1 as expected for timezone-offsets
            'Daylight saving is known for current year
            'Avoid determining this if daylight savings will start/end very closely to midnight of new years eve
            ' as then it can determine previus/next year (next year for eastern hemisphere where it is March -> DST will start)
            '   and hence incorrect saying it is not set.
            ' Solution is to use may 1st as checkdate as DST will then always not be in start/end period
            ' and November 1st for the southern hemisphere, where May 1st falls in standard time
            ' Only needed when daylight saving time is set, then period is check with next line
            Dim sync As New DateTime(DateTime.Now.Year, 5, 1) 'May 1st
            dy_bPCDaylightSavingTimeIsSet = .IsDaylightSavingTime(sync) OrElse .IsDaylightSavingTime(New DateTime(DateTime.Now.Year, 11, 1))
            ' For a zone without daylight saving, Start and End come back as DateTime.MinValue and
            ' Delta as zero, so the stored delta is then 0.
            Dim sdaydiff As System.Globalization.DaylightTime = .GetDaylightChanges(DateTime.Now.Year)
            dy_dtDaylightStart = sdaydiff.Start
            dy_dtDaylightEnd = sdaydiff.End
            dy_iDaylightDelta = sdaydiff.Delta.TotalMinutes
            ' A one-hour shift is stored as -60, the same sign convention as the offset.
            dy_iDaylightDelta = dy_iDaylightDelta * -1 'Correct to *-1 as expected for timezone-offsets
        End With
    End Sub
End Class
