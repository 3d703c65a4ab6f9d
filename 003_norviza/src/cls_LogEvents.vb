Imports System.Text

''' <summary>
''' Writes the suite's messages to the Windows event log "Application" under ApplicationName.
''' EventPriority entries pass when their priority is at most EventlogRate (a negative rate, the
''' default, lets all pass). EventFunction entries of Events0Main always pass, the other functions
''' when their bit is set in EventlogRateBit (bit 1 = Events1Middle ... bit 4 =
''' Events4ProgramFunction). It never throws, because it is called from Catch blocks.
''' </summary>
Public Class cls_LogEvents

    Public Enum EventPriority
        Events0Main = 0
        Events1Middle = 1
        Events2OPC = 2
        Events3Redundance = 3
        Events9All = 9
    End Enum

    Public Enum EventFunction
        Events0Main = 0
        Events1Middle
        Events2ScanFunction
        Events3ConvertionFunction
        Events4ProgramFunction
    End Enum

    ''' <summary>
    ''' Event id of an entry that reports no failure.
    ''' </summary>
    Public Const Events0Ok As Integer = 0

    Public Property ApplicationName As String = ""
    Public Property PathAllUserApplication As String = ""
    Public Property EventlogRate As Integer = -1
    Public Property EventlogRateBit As Integer = 0

    Public Sub Eventlog(ByVal sb As StringBuilder, ByVal ePriority As EventPriority, ByVal eType As EventLogEntryType, Optional ByVal bLog As Boolean = True)
        If EventlogRate < 0 OrElse ePriority <= EventlogRate Then sub_Write(sb.ToString, eType, 0, ePriority)
    End Sub

    Public Sub Eventlog(ByVal sTitle As String, ByVal sMessage As String, ByVal ePriority As EventPriority, ByVal eType As EventLogEntryType, Optional ByVal bLog As Boolean = True)
        Eventlog(New StringBuilder(sTitle).AppendLine().Append(sMessage), ePriority, eType, bLog)
    End Sub

    Public Sub Eventlog(ByVal sb As StringBuilder, ByVal eFunction As EventFunction, ByVal eType As EventLogEntryType, ByVal bLog As Boolean)
        Eventlog(sb.ToString, Events0Ok, eFunction, eType, bLog)
    End Sub

    Public Sub Eventlog(ByVal sMessage As String, ByVal iEventID As Integer, ByVal eFunction As EventFunction, ByVal eType As EventLogEntryType, ByVal bLog As Boolean)
        If eFunction = EventFunction.Events0Main OrElse (EventlogRateBit And (1 << eFunction)) <> 0 Then sub_Write(sMessage, eType, iEventID, eFunction)
    End Sub

    Private Sub sub_Write(ByVal sMessage As String, ByVal eType As EventLogEntryType, ByVal iEventID As Integer, ByVal iCategory As Short)
        Try
            Dim dy_sSource As String = If(ApplicationName.Length > 0, ApplicationName, "Application")
            If Not Diagnostics.EventLog.SourceExists(dy_sSource) Then Diagnostics.EventLog.CreateEventSource(dy_sSource, "Application")
            Diagnostics.EventLog.WriteEntry(dy_sSource, Left(sMessage, 32000), eType, iEventID, iCategory)
        Catch ex As Exception
            Debug.WriteLine(sMessage & vbCrLf & ex.ToString)
        End Try
    End Sub

End Class

''' <summary>
''' Event ids of the service's sync entries.
''' </summary>
Public Class Events
    Public Enum Event0Ok
        ok = 0
    End Enum
    Public Enum Event1Failure
        nok = 1
    End Enum
End Class
