' Runs as a Windows service whose start happens in two stages. OnStart calls fkt_main, and only
' when that returns 0 or less does it log the start and arm a 20-second auto-reset timer. When the
' timer fires, its handler logs, calls sub_ThreadingStart and stops the timer, so the threading
' begins once, after the delay and outside the service start call. OnStop calls sub_ThreadingStop.
' Failures are written through clsLog.Eventlog, and the numeric labels on the statements let
' Err.Erl report which step failed.
Imports System.ComponentModel
Imports System.ServiceProcess

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class AdvancedSmartMoveSVC
    Inherits System.ServiceProcess.ServiceBase

    Private tm_StartScan As Timers.Timer
    ''' <summary>
    ''' Holds the delay timer created in OnStart, which TimerFiredStartRedundance then uses and
    ''' stops; it stays Nothing when fkt_main reports a fault.
    ''' </summary>
    Private tm_StartRedundance As Timers.Timer

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
10:     Dim sb As New System.Text.StringBuilder
20:     sb.Append("AdvancedSmartMoveSVC.OnStart").AppendLine()
30:     sb.Append("args()" & args.ToString).AppendLine()

40:     Try
50:         Dim dy_Msg As String = ""

70:         If fkt_main() > 0 Then

                ' A positive result from fkt_main records its name and skips the timer, so the
                ' error block after the If logs it; OnStart still returns normally.
                dy_Msg = "fkt_main"

            Else
                'Eintrag Start Service
60:             clsLog.Eventlog("OnStart()" & vbCrLf _
                                & "Service started", cls_LogEvents.Events0Ok, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Information, False)

80:             dy_Msg = "tm_StartRedundance"
90:             tm_StartRedundance = New Timers.Timer(20000)    '20 sekunden
100:            AddHandler tm_StartRedundance.Elapsed, AddressOf TimerFiredStartRedundance
110:            With tm_StartRedundance
120:                .AutoReset = True
130:                .Enabled = True
140:                .Start()
150:
                End With
160:            Return

            End If

170:        dy_sErrorMessage = "Get Fault from from subroutine " & dy_Msg
180:        sb.Append(dy_sErrorMessage).AppendLine()
190:        clsLog.Eventlog(sb, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
200:
        Catch ex As Exception
210:        sb.Append("Error line: " & Err.Erl).AppendLine()
220:        sb.Append("Error line: " & Err.Erl).AppendLine()
230:        sb.Append(ex.ToString).AppendLine()
240:        clsLog.Eventlog(sb, cls_LogEvents.EventFunction.Events0Main, EventLogEntryType.Error, True)
250:
        End Try
    End Sub

    '' Stop this service.
    Protected Overrides Sub OnStop()
10:     Try

            ' Any exception is logged with Err.Erl, which gives the numeric label of the last
            ' labelled statement reached before the failure.
            sub_ThreadingStop()

140:
        Catch ex As Exception
150:        dy_sErrorMessage = " - Line:" & Err.Erl
160:        clsLog.Eventlog("AdvancedSmartMoveSVC.OnStop" & vbCrLf _
                            & dy_sErrorMessage & vbCrLf _
                            & ex.ToString, cls_LogEvents.Events0Ok, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
170:
        End Try

    End Sub


    Private Sub TimerFiredStartRedundance(ByVal sender As Object,
                                          ByVal e As Timers.ElapsedEventArgs)
        Dim Beschriftung As String = ""

        clsLog.Eventlog("TimerFiredStartRedundance()" & vbCrLf _
                        & "  Start Scan Routine ...", cls_LogEvents.Events0Ok, cls_LogEvents.EventFunction.Events4ProgramFunction, EventLogEntryType.Information, False)
        ' Stop comes after the start call, so this auto-reset timer, which would otherwise fire
        ' every 20 seconds, starts the threading only once.
        sub_ThreadingStart()
        tm_StartRedundance.Stop()
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base class is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        ' Creates my class instance (ServiceBase-derived)

        Dim servToRun() As ServiceBase

        servToRun = New ServiceBase() {New AdvancedSmartMoveSVC}
        ' Run blocks while the service control manager drives OnStart and OnStop on this single
        ' instance.
        ServiceBase.Run(servToRun)
    End Sub

#Region "Designer-Code"
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.EventLog1 = New System.Diagnostics.EventLog()
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'AdvancedSmartMoveSVC
        '
        Me.ServiceName = "AdvancedSmartMoveSVC"
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
#End Region

End Class
