Module mod_Main

    Public gl_bServiceIsServer As Boolean
    Public gl_bSystemErrorStatus As Boolean = False

    Public Function fkt_main() As Integer

        'Reads General Settings
        Static mutex As New System.Threading.Mutex(False, "AdvancedSmartMoveSVCMutex")
        ' The named mutex keeps a second instance from running. WaitOne(0) does not block, and
        ' when another instance holds the mutex this process ends at once.
        If (Not mutex.WaitOne(0, False)) Then
            mutex.Close()
            mutex = Nothing
            End
        End If

        fkt_main = fkt_MainRead()

        'First Check if the Serialnumber is correct
        'If gl_bDemoVersion = False and serialNumber is not correct, nothing happens in Demomode

        'Check if Serialnumber is correct
        gl_bDemoVersion = Not fkt_SerialCheckOK(Now.Date, "", "")

        ' In demo mode the function stops here and returns 1, before any project is loaded.
        If gl_bDemoVersion = True Then
            'Info that service does nothing in Demoversion
            clsLog.Eventlog("DEMOVERSION --> NO WINDOWS SERVICE FUNCTION IN DEMO VERSION!!! CHECK SERIALNO.", 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
            clsLog.Eventlog("DEMOVERSION --> NO WINDOWS SERVICE FUNCTION IN DEMO VERSION!!! CHECK SERIALNO.", 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
            clsLog.Eventlog("DEMOVERSION --> NO WINDOWS SERVICE FUNCTION IN DEMO VERSION!!! CHECK SERIALNO.", 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
            Return 1
        End If

        ' A result of 0 is only logged. The function still returns the fkt_MainRead result.
        If fkt_scanloadSettings(True) = 0 Then
            clsLog.Eventlog("Error reading Projects... ", 0, cls_LogEvents.EventFunction.Events1Middle, EventLogEntryType.Information, False)
        End If

    End Function

End Module
