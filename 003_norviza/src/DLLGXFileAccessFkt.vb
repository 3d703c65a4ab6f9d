' Reads the header, groups, channels, batch data, users, signatures, operation log and calibration
' points of a GX recorder file through the DLLGXFileAccess library, and turns them into display
' strings and list objects. Readers that take lhandle open the file by name when it is 0 and close
' it after their Try block. A nonzero handle stays with the caller, so GXGetInfo and GXGetCC1Data
' can call other readers on a file that is already open. Library results land in shared
' DLLGXFileAccess fields and must be used before the next call overwrites them. Readers that
' convert times first load dstFlag and gxTimeZone through DllGXFAGetCommonInfo.
Imports System
Imports System.Text

Imports System.Reflection
Imports System.Runtime.InteropServices


Partial Module DLLGXFileAccessFkt
    ''' <summary>
    ''' Holds the status code returned by the latest DLLGXFileAccess call. Every call assigns it
    ''' anew, so it reflects only the last step.
    ''' </summary>
    Private dy_iErrStatus As Integer
    Private j As Integer
    Private i As Integer
    Private gl_lDayLightSettingFlag As Integer

    Friend Sub sub_GXClearValues()

    End Sub


    ''' <summary>
    ''' Lists every group of the file, valid or not, in group-index order, and fills the three ByRef
    ''' arrays in parallel with one slot per group index. A valid group gets its filtered name and
    ''' channel count. Then the group's channels are walked, and the number of each channel found in
    ''' the file is appended to arGroupChannel with a trailing comma. A group that is not valid
    ''' still gets a list entry with default fields and keeps Nothing in arGroupName. With lhandle 0
    ''' the file is opened here and closed after the Try block.
    ''' </summary>
    Friend Function GXGetGroupInfo(ByVal lhandle As Integer, ByVal sFileName As String, _
                                   ByRef arGroupName As String(), _
                                   ByRef arGroupChannelCount As Int32(), _
                                   ByRef arGroupChannel As String()) As List(Of cls_ListGroups)
        Dim iStep As Int32 = 10
        Dim strB As New StringBuilder

        iStep = 20
        strB.Append("DLLGXFileAccessFkt.GXGetGroupInfo").AppendLine()

        iStep = 30
        strB.Append(sFileName).AppendLine()
        iStep = 40

        iStep = 50
        ' This list is returned even after an error, holding the groups added before it.
        Dim lstGroups As New List(Of cls_ListGroups)
        iStep = 60
        Dim clGrp As cls_ListGroups
        Dim iFileHandle As Integer = lhandle

        Try
            iStep = 70
            Dim chNo As Short
            iStep = 80
            Dim grpNo As Integer
            iStep = 90

            iStep = 100
            iStep = 110
            ' A handle of 0 means the caller has no open file. iFileHandle then receives the new
            ' handle, and the close at the end depends on the same test.
            If lhandle = 0 Then
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If

            iStep = 120

            Dim j As Integer = 0
            iStep = 130

            iStep = 140
            ' The group count goes into the shared DLLGXFileAccess.groupNum, which bounds the
            ' loop. With 0 groups the loop body never runs and the ByRef arrays stay as the caller
            ' passed them.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupNum(iFileHandle, DLLGXFileAccess.groupNum)

            iStep = 150
            For j = 0 To DLLGXFileAccess.groupNum - 1
                iStep = 160
                clGrp = New cls_ListGroups
                iStep = 170
                ' Group j's validity, number, channel count and name are written into shared
                ' DLLGXFileAccess fields. The rest of this iteration reads them before the next
                ' call replaces them.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupInfo(iFileHandle, j, DLLGXFileAccess.grpValidFlag, _
                    DLLGXFileAccess.grpNo, DLLGXFileAccess.chNumInGrp, DLLGXFileAccess.groupName)
                iStep = 180

                iStep = 190
                ' Preserve keeps the entries of earlier groups while each array grows to j + 1
                ' elements, for a group that is not valid too.
                ReDim Preserve arGroupName(j)

                iStep = 200
                ReDim Preserve arGroupChannelCount(j)

                iStep = 210
                ReDim Preserve arGroupChannel(j)

                ' Only a valid group gets a name, count and group number. For any other group
                ' those stay at their defaults, yet its channels are still read below with
                ' whatever chNumInGrp holds after the call.
                If DLLGXFileAccess.grpValidFlag <> 0 Then

                    iStep = 220
                    arGroupName(j) = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                            sTextChars, True)

                    iStep = 230
                    arGroupChannelCount(j) = DLLGXFileAccess.chNumInGrp

                    iStep = 240
                    ' The group number stored here is the index plus 1, not the library's grpNo.
                    ' GXGetGroupInfoEx stores grpNo instead.
                    clGrp.lGroupNo = j + 1
                    iStep = 250
                    clGrp.sGroupName = arGroupName(j)
                    iStep = 260
                    clGrp.lGroupChannelCount = DLLGXFileAccess.chNumInGrp
                    iStep = 270
                End If

                Dim i As Int32

                ' grpNo is the 0-based group index j, the same one passed to DllGXFAGetGroupInfo,
                ' so the per-channel call addresses the same group.
                grpNo = j
                iStep = 280
                For i = 0 To DLLGXFileAccess.chNumInGrp - 1
                    iStep = 290
                    iStep = 300
                    ' Fills the shared fields for channel slot i of the group. Of these, only
                    ' chIdxInFile is used afterwards, as the index of that channel among the
                    ' file's channels.
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupChInfo(iFileHandle, _
                        grpNo, i, DLLGXFileAccess.chIdxInFile, DLLGXFileAccess.chShow, DLLGXFileAccess.chMin, _
                        DLLGXFileAccess.chMax, DLLGXFileAccess.zoneMin, DLLGXFileAccess.zoneMax, _
                        DLLGXFileAccess.tripShow01, DLLGXFileAccess.tripColor01, DLLGXFileAccess.tripValue01, _
                        DLLGXFileAccess.tripShow02, DLLGXFileAccess.tripColor02, DLLGXFileAccess.tripValue02, _
                        DLLGXFileAccess.tripShow03, DLLGXFileAccess.tripColor03, DLLGXFileAccess.tripValue03, _
                        DLLGXFileAccess.tripShow04, DLLGXFileAccess.tripColor04, DLLGXFileAccess.tripValue04, _
                        DLLGXFileAccess.chColor, DLLGXFileAccess.yAxisShow, DLLGXFileAccess.yAxisType)

                    iStep = 310
                    ' A negative chIdxInFile is skipped. Only a slot with an index of 0 or above
                    ' is looked up in the file's channel table.
                    If DLLGXFileAccess.chIdxInFile >= 0 Then
                        iStep = 320

                        iStep = 330
                        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, DLLGXFileAccess.chIdxInFile, _
                                                DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, _
                                                DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, _
                                                DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, _
                                                DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, _
                                                DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

                        iStep = 340
                        DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                sTextChars, True)
                        iStep = 350
                        ' The channel number is the digits of the name read as a number. For
                        ' example, "CH012" gives "012", and Val turns that into 12. Unlike
                        ' fkt_GXChannelNo, no 1000 or 2000 is added for names starting "CHA" or
                        ' "CHC".
                        chNo = Val(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                "0123456789", True))
                        iStep = 360
                        ' A slot added by ReDim Preserve starts as Nothing, and concatenation
                        ' treats it as empty. So channels CH001 and CH003 give "1,3,", and the
                        ' trailing comma stays.
                        arGroupChannel(j) &= chNo & ","
                        iStep = 370
                    End If
                    iStep = 380
                Next
                iStep = 390

                ' The comma list built for index j becomes the group's channel list. For a group
                ' with no channels in the file it keeps the slot's prior value, which is Nothing
                ' for a new slot.
                clGrp.sGroupChannelList = arGroupChannel(j)
                iStep = 400
                lstGroups.Add(clGrp)
                iStep = 410
            Next
            iStep = 430
        Catch ex As Exception
            iStep = 440
            strB.Append("Error line: " & Err.Erl).AppendLine()
            iStep = 450
            strB.Append(ex.ToString).AppendLine()
            iStep = 460
            ' The logged text holds the function name, the file name and the exception. The groups
            ' added before the error are still returned.
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            iStep = 470
        End Try
        iStep = 420
        ' Closes only a handle this function opened. A caller's handle stays open, also when the
        ' Try block ended with an error.
        If lhandle = 0 Then
            DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        End If
        Return lstGroups
    End Function

    ''' <summary>
    ''' Lists only the valid groups, each with the library's group number, its filtered name, and
    ''' two comma-separated lists without a trailing comma: channel numbers and channel names. Each
    ''' channel number appears at most once and is counted in lGroupChannelCount. The ByRef
    ''' bDemoVersion defaults to True; then the name and both lists read "DEMO", while the group
    ''' number and channel count stay real. With lhandle 0 the file is opened here and closed after
    ''' the Try block.
    ''' </summary>
    Friend Function GXGetGroupInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, _
                                 Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)
        Dim iStep As Int32 = 10
        Dim strB As New StringBuilder

        iStep = 20
        strB.Append("DLLGXFileAccessFkt.GXGetGroupInfoEx").AppendLine()

        iStep = 30
        strB.Append(sFileName).AppendLine()
        iStep = 40

        iStep = 50
        Dim lstGroups As New List(Of cls_ListGroups)
        iStep = 60
        Dim clGrp As cls_ListGroups
        Dim iFileHandle As Integer = lhandle

        Try
            iStep = 70
            Dim chNo As Short
            iStep = 80
            Dim grpNo As Integer
            iStep = 90

            iStep = 100
            iStep = 110
            If lhandle = 0 Then
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If

            iStep = 120
            ' These two strings collect one group's channel names and channel numbers. They are
            ' reset for each valid group.
            Dim sTmpGroupChannelListName As String = ""
            Dim sTmpGroupChannelList As String = ""
            iStep = 130
            Dim j As Integer = 0
            iStep = 140
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupNum(iFileHandle, DLLGXFileAccess.groupNum)

            iStep = 150
            For j = 0 To DLLGXFileAccess.groupNum - 1
                ' The three outputs are cleared before each call. If the library writes nothing
                ' for a group, it then does not inherit the previous group's count, name or
                ' number.
                DLLGXFileAccess.chNumInGrp = 0
                DLLGXFileAccess.groupName = ""
                DLLGXFileAccess.grpNo = 0
                iStep = 170
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupInfo(iFileHandle, j, DLLGXFileAccess.grpValidFlag, _
                    DLLGXFileAccess.grpNo, DLLGXFileAccess.chNumInGrp, DLLGXFileAccess.groupName)
                iStep = 180
                ' The test is greater than 0, so a negative flag also drops the group.
                ' GXGetGroupInfo accepts any nonzero flag.
                If DLLGXFileAccess.grpValidFlag > 0 Then
                    iStep = 160
                    clGrp = New cls_ListGroups
                    sTmpGroupChannelListName = ""
                    sTmpGroupChannelList = ""

                    iStep = 240
                    ' This is the group number the library reports, not the index plus 1 that
                    ' GXGetGroupInfo uses.
                    clGrp.lGroupNo = DLLGXFileAccess.grpNo
                    iStep = 250
                    clGrp.sGroupName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                        sTextChars, True)

                    Dim i As Int32

                    Dim sTmpChannelName As String
                    ' The channel calls below address the group by its 0-based index j, not by the
                    ' library's grpNo.
                    grpNo = j
                    ' The count starts at 0 and rises once per distinct positive channel number.
                    ' It can end below chNumInGrp when slots are negative, numbered 0 or repeated.
                    clGrp.lGroupChannelCount = 0
                    iStep = 280
                    For i = 0 To DLLGXFileAccess.chNumInGrp - 1
                        sTmpChannelName = ""
                        ' Both are cleared for each slot, so a skipped slot carries nothing over
                        ' from the previous channel.
                        chNo = 0
                        iStep = 290
                        iStep = 300
                        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupChInfo(iFileHandle, _
                            grpNo, i, DLLGXFileAccess.chIdxInFile, DLLGXFileAccess.chShow, DLLGXFileAccess.chMin, _
                            DLLGXFileAccess.chMax, DLLGXFileAccess.zoneMin, DLLGXFileAccess.zoneMax, _
                            DLLGXFileAccess.tripShow01, DLLGXFileAccess.tripColor01, DLLGXFileAccess.tripValue01, _
                            DLLGXFileAccess.tripShow02, DLLGXFileAccess.tripColor02, DLLGXFileAccess.tripValue02, _
                            DLLGXFileAccess.tripShow03, DLLGXFileAccess.tripColor03, DLLGXFileAccess.tripValue03, _
                            DLLGXFileAccess.tripShow04, DLLGXFileAccess.tripColor04, DLLGXFileAccess.tripValue04, _
                            DLLGXFileAccess.chColor, DLLGXFileAccess.yAxisShow, DLLGXFileAccess.yAxisType)

                        iStep = 310
                        If DLLGXFileAccess.chIdxInFile >= 0 Then
                            iStep = 320

                            iStep = 330
                            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, DLLGXFileAccess.chIdxInFile, _
                                                    DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, _
                                                    DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, _
                                                    DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, _
                                                    DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, _
                                                    DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

                            iStep = 340
                            sTmpChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                    sTextChars, True)
                            iStep = 350
                            ' Only the digits are read. For example, "CH005" gives 5, and a number
                            ' of 0 is dropped by the test below. No CHA or CHC offset is added
                            ' here.
                            chNo = Val(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                    "0123456789", True))
                            ' Only positive numbers are listed. Take the list "1,12,": a 2
                            ' searches ",1,12," for ",2,", finds nothing and is added, while a
                            ' second 1 finds ",1," and is skipped. The leading comma lets the
                            ' first entry match at all.
                            If chNo > 0 Then
                                ' The test looks for the number between commas in the list text.
                                ' A number already listed is not added or counted again, and its
                                ' name is also dropped.
                                If ("," & sTmpGroupChannelList).Contains("," & chNo & ",") = False Then
                                    iStep = 360
                                    sTmpGroupChannelListName &= sTmpChannelName & ","
                                    iStep = 361
                                    sTmpGroupChannelList &= chNo & ","
                                    clGrp.lGroupChannelCount += 1
                                End If
                            End If
                            iStep = 370
                        End If
                        iStep = 380
                    Next
                    iStep = 381
                    ' Strips the single trailing comma, so "1,2," becomes "1,2". An empty list
                    ' stays empty.
                    sTmpGroupChannelListName = If(sTmpGroupChannelListName.EndsWith(","), sTmpGroupChannelListName.Substring(0, sTmpGroupChannelListName.Length - 1), sTmpGroupChannelListName)
                    iStep = 382
                    sTmpGroupChannelList = If(sTmpGroupChannelList.EndsWith(","), sTmpGroupChannelList.Substring(0, sTmpGroupChannelList.Length - 1), sTmpGroupChannelList)
                    iStep = 390
                    clGrp.sGroupChannelList = sTmpGroupChannelList
                    iStep = 391
                    clGrp.sGroupChannelListName = sTmpGroupChannelListName
                    ' Masking runs after the lists are built, and it leaves lGroupNo and
                    ' lGroupChannelCount as read from the file.
                    If bDemoVersion = True Then
                        clGrp.sGroupName = "DEMO"
                        iStep = 392
                        clGrp.sGroupChannelList = "DEMO"
                        iStep = 393
                        clGrp.sGroupChannelListName = "DEMO"
                    End If
                    iStep = 400
                    ' Only valid groups reach the list, so list positions stop matching group
                    ' indices once a group is skipped.
                    lstGroups.Add(clGrp)
                    iStep = 270
                End If
                iStep = 410
            Next
            iStep = 430
        Catch ex As Exception
            iStep = 440
            strB.Append("Error line: " & Err.Erl).AppendLine()
            iStep = 450
            strB.Append(ex.ToString).AppendLine()
            iStep = 460
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            iStep = 470
        End Try
        iStep = 420
        ' The file is closed only when this function opened it, also after an error.
        If lhandle = 0 Then
            DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        End If
        Return lstGroups
    End Function

    ''' <summary>
    ''' The characters the readers keep of a text the library returns.
    ''' </summary>
    Private Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

    ''' <summary>
    ''' Converts a GX time, UTC seconds and milliseconds, as ConvertRecorderTimeInSecToDateTime does
    ''' once it is moved to the recorder's local time: gxTimeZone minutes east of UTC, and one hour
    ''' more when lDayLightSettingFlag is 1 (daylight saving time). iDateTimeToUnixTimestamp gets the
    ''' UTC seconds. Always returns 0.
    ''' </summary>
    Friend Function ConvertSmartDacRecorderTimeInSecToDateTime(ByVal iTimeSec_IN As Integer, ByVal iTimeMsec_IN As Integer, ByRef dDateTime As DateTime, ByRef lDayLightSettingFlag As Integer, ByRef gxTimeZone As Integer, Optional ByRef sDate As String = "", Optional ByRef sTimeHHMMSSMM As String = "", Optional ByRef sTimeHHMMSS As String = "", Optional ByRef sDateTimeHHMMSS As String = "", Optional ByRef sMsec As String = "", Optional ByRef iDateTimeToUnixTimestamp As Integer = 0) As Integer
        ' Shifts UTC seconds to recorder local time by adding the time zone minutes times 60, plus
        ' 3600 only when the flag is exactly 1. For example, 1000000 s with gxTimeZone 60 and flag
        ' 1 gives 1000000 + 3600 + 3600 = 1007200.
        Dim iLocalTimeSec As Integer = iTimeSec_IN + gxTimeZone * 60 + If(lDayLightSettingFlag = 1, 3600, 0)
        ' The daylight hour is already inside iLocalTimeSec, and 0 goes in the flag position of
        ' the call that builds dDateTime and the strings.
        DllDXADVFileAccess.ConvertRecorderTimeInSecToDateTime(iLocalTimeSec, iTimeMsec_IN, dDateTime, 0, gxTimeZone, sDate, sTimeHHMMSSMM, sTimeHHMMSS, sDateTimeHHMMSS, sMsec)
        ' The Unix timestamp output keeps the unshifted UTC seconds, not the local value.
        iDateTimeToUnixTimestamp = iTimeSec_IN
        Return 0
    End Function

    ''' <summary>
    ''' The name of a channel type (DLLGXFA_CHTYPE_*): Meas, Math, Comm or Unknown.
    ''' </summary>
    Friend Function fkt_getsChannelType(ByVal chType As Integer) As String
        Select Case chType
            Case DLLGXFileAccess.DLLGXFA_CHTYPE_Meas : Return "Meas"
            Case DLLGXFileAccess.DLLGXFA_CHTYPE_Math : Return "Math"
            Case DLLGXFileAccess.DLLGXFA_CHTYPE_Comm : Return "Comm"
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' The number of a channel as GXGetMeasDataEx gives it: the digits of its name, plus 1000 for a
    ''' name starting "CHA" and 2000 for one starting "CHC".
    ''' </summary>
    Private Function fkt_GXChannelNo(ByVal sChannelName As String) As Integer
        ' StartsWith is case-sensitive, and digits anywhere in the name are joined. So "CHA012"
        ' gives 1000 + 12 = 1012, "CHC005" gives 2005, and "CH003" gives 3.
        Return If(sChannelName.StartsWith("CHA"), 1000, If(sChannelName.StartsWith("CHC"), 2000, 0)) + Val(fkt_StrFilter(sChannelName, "0123456789", True))
    End Function

    ''' <summary>
    ''' Reads the header into display strings and counts, as DXADVGetInfo does. With lhandle 0 the
    ''' file is opened and closed here. Times are local recorder times (time zone and daylight flag
    ''' applied); sDeviceType is the mode code, sSerialNo the hardware ID, sFileMessage the file
    ''' header, the conditions are the start and end factors, sTimeCorrect the time change flag.
    ''' Started/stopped by and the users come from the batch info, lUserInfo is the number of login
    ''' users, lAlarmON the number of alarms that switch on, lGroupNum counts the valid groups,
    ''' sGroupName joins their names with " - " and lChInGrpNum is the largest group;
    ''' sCalibrationMode is the calibration mode of the first channel that has one. The library
    ''' knows no blocks or alarm level count, so lBlockNum and lAlarmLevels keep the caller's values. Errors are logged and their message goes to
    ''' Errflag; outputs set before keep their values.
    ''' </summary>
    Friend Sub GXGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String,
                         Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", Optional ByRef sEndDate As String = "", Optional ByRef sEndTimeMsec As String = "", Optional ByRef lStartSerial As Integer = 0, Optional ByRef lEndSerial As Integer = 0, Optional ByRef lTimeZone As Integer = 0, Optional ByRef lLogDigit As Integer = 0, Optional ByRef lImageNum As Integer = 0,
                         Optional ByRef lDayLightSettingFlag As Integer = 0, Optional ByRef lLogNum As Integer = 0, Optional ByRef lSignatureNum As Integer = 0, Optional ByRef sProcessType As String = "", Optional ByRef sCalibrationMode As String = "OFF", Optional ByRef Errflag As String = "")
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetInfo").AppendLine()
        strB.Append(sFileName).AppendLine()
        ' The Long handle is narrowed to the Integer handle that the library calls take.
        Dim iFileHandle As Integer = CInt(lhandle)
        Dim s As String = ""
        Dim arGroupName() As String = Nothing, arGroupChannelCount() As Integer = Nothing
        Dim iProcType, iCalibMode, iCalibPointNum As Integer
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            ' Loads serial numbers, file type, hardware ID, time-change flag, start and end times
            ' and factors into shared DLLGXFileAccess fields. The outputs below are copied from
            ' them.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(iFileHandle, DLLGXFileAccess.fileSerial, DLLGXFileAccess.fileType, DLLGXFileAccess.guid(0), DLLGXFileAccess.fileguid(0), DLLGXFileAccess.hardwareID, DLLGXFileAccess.timeChangeFlag, DLLGXFileAccess.startSerial, DLLGXFileAccess.endSerial, DLLGXFileAccess.startTimeSec, DLLGXFileAccess.startTimeMsec, DLLGXFileAccess.endTimeSec, DLLGXFileAccess.endTimeMsec, DLLGXFileAccess.startFactor, DLLGXFileAccess.endFactor)
            ' Supplies mode code, header, data count, scan interval, daylight flag, time zone, CRC
            ' status and trigger. dstFlag and gxTimeZone must be loaded here, before the time
            ' conversions below.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
            lCRCStatus = DLLGXFileAccess.crcStatus
            Select Case DLLGXFileAccess.fileType
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Display : sFileType = "Display data"
                Case DLLGXFileAccess.DLLGXFA_FTYPE_Event : sFileType = "Event data"
                ' An unknown type shows its code between dashes, so 7 gives "-7-".
                Case Else : sFileType = "-" & DLLGXFileAccess.fileType & "-"
            End Select
            sDeviceType = fkt_StrFilter(DLLGXFileAccess.modeCode, sTextChars, True)
            sSerialNo = fkt_StrFilter(DLLGXFileAccess.hardwareID, sTextChars, True)
            sFileMessage = fkt_StrFilter(DLLGXFileAccess.fileHeader, sTextChars, True)
            ' Writes the three channel counts straight into the caller's variables. The
            ' calibration loop at the end reuses them.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelNumInfo(iFileHandle, lMeasChannelCount, lMathChannelCount, lExtChannelCount)
            lValidDataCount = DLLGXFileAccess.dataNum
            sSampleRate = DLLGXFileAccess.scanInterval.ToString
            sTimeCorrect = DLLGXFileAccess.timeChangeFlag.ToString
            lTriggerNo = DLLGXFileAccess.trigIdx
            ' The start and end factors are shown as their numeric codes.
            sStartingCond = DLLGXFileAccess.startFactor.ToString
            sDividingCond = DLLGXFileAccess.endFactor.ToString
            ' Only the .low member of each serial is passed on.
            lStartSerial = DLLGXFileAccess.startSerial.low
            lEndSerial = DLLGXFileAccess.endSerial.low
            lTimeZone = DLLGXFileAccess.gxTimeZone
            lDayLightSettingFlag = DLLGXFileAccess.dstFlag
            lLogDigit = DLLGXFileAccess.logDigit
            ' Nothing fills the DateTime slot, so that result is dropped. The three string outputs
            ' (date, time with milliseconds, time without) become sStartDate, sStartTimeMsec and
            ' sStartTimeEasy.
            ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.startTimeSec.low, DLLGXFileAccess.startTimeMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sStartDate, sStartTimeMsec, sStartTimeEasy)
            sStartTime = sStartDate & " " & sStartTimeMsec
            ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.endTimeSec.low, DLLGXFileAccess.endTimeMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sEndDate, sEndTimeMsec, sEndTimeEasy)
            sEndTime = sEndDate & " " & sEndTimeMsec
            ' The trigger takes only the date and the time with milliseconds; the later string
            ' outputs are left at their defaults.
            ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.trigTimeSec.low, DLLGXFileAccess.trigTimeMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, sTriggerDate, sTriggerTime)
            sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            ' Reuses the open handle, so GXGetBatchInfo neither opens nor closes the file. s takes
            ' every output not needed here, and the literal 0 arguments become temporaries for the
            ' ByRef Integers.
            GXGetBatchInfo(iFileHandle, sFileName, 0, s, 0, s, s, s, s, sStartedBy, sStartUser, sStoppedBy, sStopUser, s, s, s, s, s, s, s, s, s, s, s, s, s, s)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLoginUserNum(iFileHandle, lUserInfo)
            ' Reuses the open handle and passes Nothing for the channel lists. Only the name and
            ' count arrays are read back, and the returned group list is dropped.
            GXGetGroupInfo(iFileHandle, sFileName, arGroupName, arGroupChannelCount, Nothing)
            ' With no groups the arrays are never sized and stay Nothing, so the group outputs
            ' keep their prior values.
            If arGroupName IsNot Nothing Then
                ' A group that is not valid keeps an empty slot (Nothing) and is left out.
                lGroupNum = arGroupName.Count(Function(n) n IsNot Nothing)
                ' A group that is not valid keeps count 0 in its slot. For example, counts {4, 0,
                ' 6} give 6.
                lChInGrpNum = arGroupChannelCount.Max
                ' For example, names {"A", Nothing, "B"} give lGroupNum 2 and sGroupName "A - B".
                sGroupName = String.Join(" - ", arGroupName.Where(Function(n) n IsNot Nothing))
            End If
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetMessageNum(iFileHandle, lEventNum)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmNum(iFileHandle, lAlarmNum)
            lAlarmON = 0
            ' Each alarm record is loaded into shared fields, and only alarmStatus is checked.
            ' Every record whose status equals DLLGXFA_ALMSTS_On adds 1, and with 0 alarms the
            ' count stays 0.
            For k As Integer = 0 To lAlarmNum - 1
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetAlarmInfo(iFileHandle, k, DLLGXFileAccess.alarmSerial, DLLGXFileAccess.alarmChIdx, DLLGXFileAccess.alarmStatus, DLLGXFileAccess.level, DLLGXFileAccess.alarmType, DLLGXFileAccess.dataIndex, DLLGXFileAccess.alarmTimeSec, DLLGXFileAccess.alarmTimeMsec)
                If DLLGXFileAccess.alarmStatus = DLLGXFileAccess.DLLGXFA_ALMSTS_On Then lAlarmON += 1
            Next
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetImageNum(iFileHandle, lImageNum)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLogNum(iFileHandle, lLogNum)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetSignatureNum(iFileHandle, lSignatureNum)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetProcessType(iFileHandle, iProcType)
            ' Codes 0 to 2 map to None, Batch and Continuous. Any other code shows between dashes,
            ' for example "-5-".
            sProcessType = If(iProcType >= 0 AndAlso iProcType <= 2, {"None", "Batch", "Continuous"}(iProcType), "-" & iProcType & "-")
            ' Walks every file channel index, with a negative ext count clamped to 0. For example,
            ' 10 measuring, 2 math and -1 ext channels give indexes 0 to 11.
            For k As Integer = 0 To lMeasChannelCount + lMathChannelCount + Math.Max(lExtChannelCount, 0) - 1
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelCalibInfo(iFileHandle, k, iCalibMode, iCalibPointNum)
                ' Modes 1 to 3 take names from the table, and the first channel with one ends the
                ' loop. If every channel reports 0 or another code, sCalibrationMode keeps its
                ' incoming value, "OFF" by default.
                If iCalibMode > 0 AndAlso iCalibMode <= 3 Then
                    sCalibrationMode = {"OFF", "APPROXIMATION", "BIAS", "CORRECTFACTOR"}(iCalibMode)
                    Exit For
                End If
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            Errflag = ex.Message
        End Try
        ' Runs after the Try block, so a file opened here is closed also after an error.
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
    End Sub

    ''' <summary>
    ''' Reads the header through GXGetInfo (which opens and closes the file), lists it in the list
    ''' box, with "File damaged!" first when the CRC check failed, and returns the name/value pairs.
    ''' On error the debug text goes into the list box and Nothing comes back, as in
    ''' fkt_ReadMXFileInfo.
    ''' </summary>
    Friend Function fkt_ReadGXFileInfo(ByRef sFileName As String, ByRef obj_lstview As System.Windows.Forms.ListBox) As Array
        Dim sbDebug As New StringBuilder
        sbDebug.Append("DLLGXFileAccessFkt.fkt_ReadGXFileInfo").AppendLine()
        sbDebug.Append(sFileName).AppendLine()
        Try
            Dim lhandler As Integer
            ' The open test comes first so an unreadable file raises an IOException and takes the
            ' error path. The handle is closed at once because GXGetInfo, called with 0, opens the
            ' file again.
            If DLLGXFileAccess.DllGXFAOpenFile(sFileName, lhandler) <> 0 Then Throw New IO.IOException("DllGXFAOpenFile cannot read " & sFileName)
            DLLGXFileAccess.DllGXFACloseFile(lhandler)
            Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer
            Dim lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLightSettingFlag, lLogNum, lSignatureNum As Integer
            Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartDate, sStartTimeMsec As String
            Dim sStartTimeEasy, sEndTimeEasy, sEndDate, sEndTimeMsec, sProcessType, Errflag As String
            ' Starts at "OFF" so the row reads OFF when no channel reports a calibration mode. The
            ' other locals keep Nothing or 0 wherever GXGetInfo does not reach them.
            Dim sCalibrationMode As String = "OFF"
            ' Errflag receives the message of an error inside GXGetInfo. The rows below are built
            ' from whatever was filled before it.
            GXGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec,
                      sStartTimeEasy, sEndTimeEasy, sEndDate, sEndTimeMsec, lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLightSettingFlag, lLogNum, lSignatureNum, sProcessType, sCalibrationMode, Errflag)
            ' Each row pairs a field name with its value, and Integer values are stored as text in
            ' the String array. The started and stopped rows join action and user with a space,
            ' for example "[KEY] user1".
            Dim arData(,) As String = {{"sFileType", sFileType}, {"sDeviceType", sDeviceType}, {"sSerialNo", sSerialNo}, {"sFileMessage", sFileMessage},
                                       {"lMeasChannelCount", lMeasChannelCount}, {"lMathChannelCount", lMathChannelCount}, {"lExtChannelCount", lExtChannelCount},
                                       {"sSampleRate", sSampleRate}, {"lValidDataCount", lValidDataCount}, {"sStartTime", sStartTime}, {"sEndTime", sEndTime},
                                       {"sStartTimeEasy", sStartTimeEasy}, {"sEndTimeEasy", sEndTimeEasy}, {"sTriggerDateTime", sTriggerDateTime},
                                       {"lTimeZone", lTimeZone}, {"lDayLightSettingFlag", lDayLightSettingFlag}, {"sTimeCorrect", sTimeCorrect},
                                       {"sStartedBy", sStartedBy & " " & sStartUser}, {"sStoppedBy", sStoppedBy & " " & sStopUser}, {"sGroupName", sGroupName},
                                       {"lAlarmNum", lAlarmNum}, {"lEventNum", lEventNum}, {"lLogNum", lLogNum}, {"lSignatureNum", lSignatureNum},
                                       {"sProcessType", sProcessType}, {"sCalibrationMode", sCalibrationMode}}
            ' Labels run parallel to the rows of arData, 26 each, so label i describes row i. The
            ' two empty labels sit at the sStartTimeEasy and sEndTimeEasy rows. A new row needs a
            ' label at the same position.
            Dim arLabel() As String = {"File Type", "Device Type", "Serial No", "File Message", "Meas. Ch. Count", "Math Ch. Count", "Comm. Ch. Count",
                                       "Sampling Int.", "Data Count", "Start Time", "End Time", "", "", "Trigger", "Time Zone", "Daylight Saving", "Time Correct.",
                                       "Started by", "Stopped by", "Group Name", "Alarm Num.", "Event Num.", "Log Num.", "Sign Num.", "Process Type", "Calibration"}
            Return fkt_ShowFileInfo(obj_lstview, lCRCStatus, arLabel, arData)
        Catch ex As Exception
            ' Exceptions from the open test or any later step land here.
            Return fkt_ShowFileInfoError(obj_lstview, sbDebug, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the batch as DXADVGetBatchInfo does: start and stop action ([KEY], [REMOTE],
    ''' [COMMUNICATION], [EVENT], [SYSTEM IN], else [UNKNOWN-code]) and user; with the batch in use
    ''' its name and lot number, then one list row per batch comment (numbered from 1, text fields
    ''' blank; the first three also go to the comment, user and time outputs) and one per batch text
    ''' (numbered from 1, comment fields blank; the first eight also go to sBatchText1 to 8, the
    ''' first title to sBatchApplication). With lhandle 0 the file is opened and closed here. Errors
    ''' are logged and the rows read so far come back.
    ''' </summary>
    Friend Function GXGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String,
                                   ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String,
                                   ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetBatchInfo").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim lstBatch As New List(Of cls_ListBatchData)
        Dim iFileHandle As Integer = CInt(lhandle)
        Dim dtCommentTime As Date
        ' Indexed by action code. Codes 0 and 1 never reach this table, because the range tests
        ' below admit only 2 to 6.
        Dim sActions() As String = {"", "", "[KEY]", "[REMOTE]", "[COMMUNICATION]", "[EVENT]", "[SYSTEM IN]"}
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            ' Loads dstFlag and gxTimeZone, which the comment time conversion below reads.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
            ' Start and stop action codes and users go into shared fields. They are set whether or
            ' not a batch is used.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetUserActionInfo(iFileHandle, DLLGXFileAccess.startAction, DLLGXFileAccess.stopAction, DLLGXFileAccess.startUser, DLLGXFileAccess.stopUser)
            ' For example, code 3 gives "[REMOTE]", and code 9 gives "[UNKNOWN-9]".
            sBatchstartAction = If(DLLGXFileAccess.startAction >= 2 AndAlso DLLGXFileAccess.startAction <= 6, sActions(DLLGXFileAccess.startAction), "[UNKNOWN-" & DLLGXFileAccess.startAction & "]")
            sBatchStartUser = fkt_StrFilter(DLLGXFileAccess.startUser, sTextChars, True)
            sBatchstopAction = If(DLLGXFileAccess.stopAction >= 2 AndAlso DLLGXFileAccess.stopAction <= 6, sActions(DLLGXFileAccess.stopAction), "[UNKNOWN-" & DLLGXFileAccess.stopAction & "]")
            sBatchStopUser = fkt_StrFilter(DLLGXFileAccess.stopUser, sTextChars, True)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetBatchInfo(iFileHandle, DLLGXFileAccess.batchUsedFlag, DLLGXFileAccess.batchName, DLLGXFileAccess.lotNo, DLLGXFileAccess.lotNoDigit)
            lBatchFlag = DLLGXFileAccess.batchUsedFlag
            ' When the batch is not in use, only the actions and users are set and the list comes
            ' back empty.
            If lBatchFlag <> 0 Then
                sBatchName = fkt_StrFilter(DLLGXFileAccess.batchName, sTextChars, True)
                lBatchNo = DLLGXFileAccess.lotNo
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetBatchCommentNum(iFileHandle, DLLGXFileAccess.batchCommentNum)
                ' Comment k becomes row k + 1, with a comment number of 1 or more.
                For k As Integer = 0 To DLLGXFileAccess.batchCommentNum - 1
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetBatchComment(iFileHandle, k, DLLGXFileAccess.batchTimeSec, DLLGXFileAccess.batchTimeMsec, DLLGXFileAccess.batchUser, DLLGXFileAccess.batchComment)
                    ' lBatchCommentTimeInSec keeps only the low part of the 64-bit comment time.
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = DLLGXFileAccess.lotNoDigit, .sBatchName = sBatchName, .lBatchCommentNo = k + 1,
                        .sbatchCoomentUser = fkt_StrFilter(DLLGXFileAccess.batchUser, sTextChars, True), .sBatchComment = fkt_StrFilter(DLLGXFileAccess.batchComment, sTextChars, True),
                        .lBatchCommentTimeInSec = DLLGXFileAccess.batchTimeSec.low, .lBatchCommentTimeInMSec = DLLGXFileAccess.batchTimeMsec, .sbatchText = "", .sBatchTextTitel = ""}
                    ' The properties of ldata are passed ByRef, and Visual Basic copies the
                    ' written value back into each property after the call. The "" in the middle
                    ' takes the time with milliseconds, which is dropped.
                    ConvertSmartDacRecorderTimeInSecToDateTime(DLLGXFileAccess.batchTimeSec.low, DLLGXFileAccess.batchTimeMsec, dtCommentTime, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, ldata.sBatchCommentDate, "", ldata.sBatchCommentTime)
                    lstBatch.Add(ldata)
                    Select Case k
                        ' The time outputs format the local DateTime through ToString, so their
                        ' format follows the current culture. Comments after the third go only
                        ' into the list.
                        Case 0 : sBatchComment1 = ldata.sBatchComment : sBatchCMMTusername1 = ldata.sbatchCoomentUser : sBatchCMMTTime1 = dtCommentTime.ToString
                        Case 1 : sBatchComment2 = ldata.sBatchComment : sBatchCMMTusername2 = ldata.sbatchCoomentUser : sBatchCMMTTime2 = dtCommentTime.ToString
                        Case 2 : sBatchComment3 = ldata.sBatchComment : sBatchCMMTusername3 = ldata.sbatchCoomentUser : sBatchCMMTTime3 = dtCommentTime.ToString
                    End Select
                Next
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetBatchTextNum(iFileHandle, DLLGXFileAccess.batchTextNum)
                For k As Integer = 0 To DLLGXFileAccess.batchTextNum - 1
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetBatchText(iFileHandle, k, DLLGXFileAccess.batchTitle, DLLGXFileAccess.batchText)
                    ' Text rows carry comment number 0 and blank comment fields, while comment
                    ' rows are numbered from 1.
                    Dim ldata As New cls_ListBatchData With {.lBatchLotNo = lBatchNo, .lBatchLotNoDigit = DLLGXFileAccess.lotNoDigit, .sBatchName = sBatchName, .lBatchCommentNo = 0,
                        .sbatchCoomentUser = "", .sBatchCommentDate = "", .sBatchCommentTime = "", .sBatchComment = "", .lBatchTextNo = k + 1,
                        .sbatchText = fkt_StrFilter(DLLGXFileAccess.batchText, sTextChars, True), .sBatchTextTitel = fkt_StrFilter(DLLGXFileAccess.batchTitle, sTextChars, True)}
                    lstBatch.Add(ldata)
                    Select Case k
                        ' Only the first text's title goes to sBatchApplication. Texts after the
                        ' eighth go only into the list.
                        Case 0 : sBatchText1 = ldata.sbatchText : sBatchApplication = ldata.sBatchTextTitel
                        Case 1 : sBatchText2 = ldata.sbatchText
                        Case 2 : sBatchText3 = ldata.sbatchText
                        Case 3 : sBatchText4 = ldata.sbatchText
                        Case 4 : sBatchText5 = ldata.sbatchText
                        Case 5 : sBatchText6 = ldata.sbatchText
                        Case 6 : sBatchText7 = ldata.sbatchText
                        Case 7 : sBatchText8 = ldata.sbatchText
                    End Select
                Next
            End If
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return lstBatch
    End Function

    ''' <summary>
    ''' Reads the channel at index chIndex through GXGetChDataInfoEx. The library keeps no y axis
    ''' or calibration set in the channel info, so lChannelyAxis and iCC1Set keep the caller's
    ''' values; an index outside the file's channels leaves every output as it was.
    ''' </summary>
    Friend Sub GXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0, Optional ByRef sChannelTagComment As String = "")
        ' With lhandle 0, GXGetChDataInfoEx opens and closes the file once for each call.
        Dim lstChannels As List(Of cls_ListChannelInfo) = GXGetChDataInfoEx(CInt(lhandle), sFileName)
        ' Every call reads the whole channel table, so a loop over all indexes reads it once per
        ' index. An index outside the list leaves the outputs untouched.
        If chIndex < 0 OrElse chIndex >= lstChannels.Count Then Exit Sub
        With lstChannels(chIndex)
            ' CShort narrows the channel number, for example 1012 for CHA012.
            iChannelNo = CShort(.iChannelNo)
            sChannelName = .sChannelName
            sChannelTag = .sChannelTag
            sChannelTagComment = .sChannelTagComment
            sChannelUnit = .sChannelUnit
            lChannelType = .iChannelType
            lChannelDecPoint = .iChannelDecPoint
            lChannelColor = .iChannelColor
            dChannelMin = .dChannelMin
            dChannelMax = .dChannelMax
            lChannellinScl = .iChannellinScl
            lChannellogMin = .iChannellogMin
            lChannellogMax = .iChannellogMax
            lChannelDataType = .iChannelDataType
        End With
    End Sub

    ''' <summary>
    ''' Returns one entry per channel, measuring, math and communication channels in file order,
    ''' numbered as in GXGetMeasDataEx; the scale format (0 linear, 1 log) is iChannellinScl. A blank
    ''' tag falls back to the channel name and a blank tag comment to the tag. With lhandle 0 the
    ''' file is opened and closed here. Errors are logged and the channels read so far come back.
    ''' </summary>
    Friend Function GXGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetChDataInfoEx").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim lstChannels As New List(Of cls_ListChannelInfo)
        Dim iFileHandle As Integer = lhandle
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelNumInfo(iFileHandle, DLLGXFileAccess.measNum, DLLGXFileAccess.mathNum, DLLGXFileAccess.commNum)
            ' Indexes 0 up to the sum of the three counts minus 1 address the channels in file
            ' order. A negative communication count is clamped to 0.
            For k As Integer = 0 To DLLGXFileAccess.measNum + DLLGXFileAccess.mathNum + Math.Max(DLLGXFileAccess.commNum, 0) - 1
                ' Each channel's attributes land in shared fields and are copied out at once,
                ' before the next index overwrites them.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, k, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName,
                                                                      DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
                ' dChannelMin and dChannelMax take the linear scale limits whatever the scale
                ' format. The log limits go to their own fields.
                Dim clsChannel As New cls_ListChannelInfo With {.sChannelName = fkt_StrFilter(DLLGXFileAccess.channelName, sTextChars, True), .iChannelType = DLLGXFileAccess.chType, .iChannelDataType = DLLGXFileAccess.dataType,
                    .iChannelDecPoint = DLLGXFileAccess.deciPos, .iChannelColor = DLLGXFileAccess.chColor, .dChannelMin = DLLGXFileAccess.linearMin, .dChannelMax = DLLGXFileAccess.linearMax,
                    .iChannellinScl = DLLGXFileAccess.scaleFmt, .iChannellogMin = DLLGXFileAccess.logMin, .iChannellogMax = DLLGXFileAccess.logMax, .sChannelUnit = fkt_StrFilter(DLLGXFileAccess.unit, sTextChars, True)}
                ' The number comes from the filtered name, so CHA and CHC channels get the 1000
                ' and 2000 offsets of fkt_GXChannelNo.
                clsChannel.iChannelNo = fkt_GXChannelNo(clsChannel.sChannelName)
                clsChannel.sChannelTag = fkt_StrFilter(DLLGXFileAccess.tagNo, sTextChars, True)
                ' The tag fallback runs before the comment fallback. A channel with blank tag and
                ' comment therefore gets its name in both, for example "CH001" twice.
                If clsChannel.sChannelTag.Trim.Length = 0 Then clsChannel.sChannelTag = clsChannel.sChannelName
                clsChannel.sChannelTagComment = fkt_StrFilter(DLLGXFileAccess.tagComment, sTextChars, True)
                If clsChannel.sChannelTagComment.Trim.Length = 0 Then clsChannel.sChannelTagComment = clsChannel.sChannelTag
                lstChannels.Add(clsChannel)
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return lstChannels
    End Function

    ''' <summary>
    ''' Reads the recorder's login users into the arrays, one entry each: name, user ID and
    ''' password. Opens and closes the file itself. True when users were read; False when the file
    ''' has none or reading failed (logged).
    ''' </summary>
    Friend Function GXGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetUserInfo").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim iFileHandle, iUserNum, iLoginMode, iSigninAuth, iPwdStatus, iAccountSts, iAccountLevel As Integer
        Try
            ' This reader has no handle parameter and always opens the file by name.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLoginUserNum(iFileHandle, iUserNum)
            ' Sizes each array to the user count. With 0 users, ReDim to -1 gives empty arrays and
            ' the function returns False.
            ReDim sUserName(iUserNum - 1), sUserID(iUserNum - 1), sUserPW(iUserNum - 1)
            For k As Integer = 0 To iUserNum - 1
                ' The array elements are passed ByRef and receive name, ID and password. Login
                ' mode, sign-in authority, password status, account status and level go only into
                ' locals.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLoginUserInfoEx(iFileHandle, k, iLoginMode, iSigninAuth, sUserName(k), sUserID(k), sUserPW(k), iPwdStatus, iAccountSts, iAccountLevel)
                sUserName(k) = Trim(fkt_StrFilter(sUserName(k), sTextChars, True))
                ' Name and ID are filtered and trimmed; the password is kept as the library
                ' returned it.
                sUserID(k) = Trim(fkt_StrFilter(sUserID(k), sTextChars, True))
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            ' Setting the count to 0 makes the function return False, even when some users were
            ' read before the error and remain in the arrays.
            iUserNum = 0
        End Try
        ' The close runs after the Try block, also after an error.
        DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return iUserNum > 0
    End Function

    ''' <summary>
    ''' Returns one entry per signature, in file order: SignNo from 1, the status (-1 Unsigned,
    ''' 0 Pass, 1 Fail, else unknown), comment, user and the local time strings; lTimeInSec is the
    ''' recorder's UTC seconds, lTimeInMSec those seconds and the milliseconds as one number. With
    ''' lhandle 0 the file is opened and closed here. As in DXADVGetSignEx, bDemoVersion masks
    ''' nothing. Errors are logged and the signatures read so far come back.
    ''' </summary>
    Friend Function GXGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetSignEx").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim lstSign As New List(Of cls_ListSign)
        Dim iFileHandle As Integer = lhandle
        Dim iSignNum, iStatus, iSignMsec As Integer, tSignTime As DLLGXFileAccess.GXFATime64
        Dim sUser As String = "", sTitle As String = "", sComment As String = ""
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            ' Loads dstFlag and gxTimeZone for the signature time conversion.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetSignatureNum(iFileHandle, iSignNum)
            For k As Integer = 0 To iSignNum - 1
                ' Status, user, comment, time and milliseconds of signature k come back in the
                ' locals, which every iteration overwrites.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetSignatureInfo(iFileHandle, k, iStatus, sUser, sTitle, sComment, tSignTime, iSignMsec)
                ' lTimeInMSec joins the seconds and the three-digit milliseconds as text. For
                ' example, 123456 s and 7 ms give "123456" & "007" = 123456007, which equals
                ' seconds × 1000 + milliseconds for milliseconds from 0 to 999.
                Dim clsSign As New cls_ListSign With {.SignNo = k + 1, .lSignStatus = iStatus, .sSignComment = Trim(fkt_StrFilter(sComment, sTextChars, True)), .sSignUser = Trim(fkt_StrFilter(sUser, sTextChars, True)),
                    .lTimeInSec = tSignTime.low, .lTimeInMSec = CLng(tSignTime.low.ToString & iSignMsec.ToString("000"))}
                Select Case iStatus
                    Case DLLGXFileAccess.DLLGXFA_SIGNINSTS_None : clsSign.sSignStatus = "Unsigned"
                    Case DLLGXFileAccess.DLLGXFA_SIGNINSTS_Pass : clsSign.sSignStatus = "Pass"
                    Case DLLGXFileAccess.DLLGXFA_SIGNINSTS_Fail : clsSign.sSignStatus = "Fail"
                    Case Else : clsSign.sSignStatus = "unknown"
                End Select
                ' The DateTime result is dropped; the date, the time with milliseconds and the
                ' time without go into the entry.
                ConvertSmartDacRecorderTimeInSecToDateTime(tSignTime.low, iSignMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, clsSign.sSignDate, clsSign.sSignTimeWithMsec, clsSign.sSignTime)
                lstSign.Add(clsSign)
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return lstSign
    End Function

    ''' <summary>
    ''' Returns one entry per record of the recorder's operation log, in file order: LogNo from 1,
    ''' the factor (DLLGXFA_LOGFACTOR_*), user, the sub-log details joined by "; ", the local time
    ''' strings, the recorder's UTC seconds and those seconds and the milliseconds as one number.
    ''' With lhandle 0 the file is opened and closed here. As in DXADVGetLogInfoEx, bDemoVersion
    ''' masks nothing. Errors are logged and the records read so far come back.
    ''' </summary>
    Friend Function GXGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetLogInfoEx").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim lstLog As New List(Of cls_ListLog)
        Dim iFileHandle As Integer = lhandle
        Dim iLogNum, iSerial, iLogMsec, iFactor, iAction, iSubLogNum As Integer, tLogTime As DLLGXFileAccess.GXFATime64
        Dim sUser As String = "", sDetail As String = ""
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            ' Loads dstFlag and gxTimeZone for the log time conversion.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLogNum(iFileHandle, iLogNum)
            For k As Integer = 0 To iLogNum - 1
                ' Record k's time, milliseconds, factor, user and sub-log count come back in
                ' locals, which every iteration overwrites.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetLogInfo(iFileHandle, k, iSerial, tLogTime, iLogMsec, iFactor, iAction, sUser, iSubLogNum)
                Dim lstDetails As New List(Of String)
                ' Each sub-log line is filtered and trimmed. Details "A" and "B" become "A; B",
                ' and a record without sub-logs gets an empty detail.
                For iSub As Integer = 0 To iSubLogNum - 1
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetSubLogInfo(iFileHandle, k, iSub, sDetail)
                    lstDetails.Add(Trim(fkt_StrFilter(sDetail, sTextChars, True)))
                Next
                Dim clsLogEntry As New cls_ListLog With {.LogNo = k + 1, .lLogFactor = iFactor, .sLogUser = Trim(fkt_StrFilter(sUser, sTextChars, True)), .sLogDetail = String.Join("; ", lstDetails),
                    .lTimeInSec = tLogTime.low, .lTimeInMSec = CLng(tLogTime.low.ToString & iLogMsec.ToString("000"))}
                ConvertSmartDacRecorderTimeInSecToDateTime(tLogTime.low, iLogMsec, Nothing, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, clsLogEntry.sLogDate, clsLogEntry.sLogTimeWithMsec, clsLogEntry.sLogTime)
                lstLog.Add(clsLogEntry)
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return lstLog
    End Function

    ''' <summary>
    ''' Returns the calibration correction points of the selected channels, one entry per channel
    ''' and point, as DXADVGetCC1Data does: channel number (as in GXGetMeasDataEx) and name, mode
    ''' (DLLGXFA_CALIBMODE_*), point number from 1, and input and output value in the channel's unit
    ''' (raw / 10 ^ decimals). Channels are chosen by number: all without lists, else those in
    ''' sIncludeChannel, else all but those in sExcludeChannel (the exclude list wins when both are
    ''' given). bDemoVersion masks nothing. With lhandle 0 the file is opened and closed here.
    ''' Errors are logged and the entries read so far come back.
    ''' </summary>
    Friend Function GXGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        Dim strB As New StringBuilder
        strB.Append("DLLGXFileAccessFkt.GXGetCC1Data").AppendLine()
        strB.Append(sFileName).AppendLine()
        Dim lstCC1 As New List(Of cls_ListCC1Data)
        Dim iFileHandle As Integer = CInt(lhandle)
        Dim iCalibMode, iPointNum, iInput, iOutput As Integer
        Try
            If lhandle = 0 Then dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            ' Reuses the open handle, so GXGetChDataInfoEx does not reopen or close the file. Its
            ' list holds one entry per file channel in order, so index k is also the file channel
            ' index for the calibration calls.
            Dim lstChannels As List(Of cls_ListChannelInfo) = GXGetChDataInfoEx(iFileHandle, sFileName)
            For k As Integer = 0 To lstChannels.Count - 1
                ' The lists are matched against the channel number as text, for example "1012" for
                ' CHA012, not against the name.
                Dim sNo As String = lstChannels(k).iChannelNo.ToString
                ' Because of the ElseIf, the include list is ignored whenever an exclude list is
                ' given.
                If Not IsNothing(sExcludeChannel) Then
                    If clsConvert.ConvArray2ListObject(sExcludeChannel).Contains(sNo) Then Continue For
                ElseIf Not IsNothing(sIncludeChannel) Then
                    If Not clsConvert.ConvArray2ListObject(sIncludeChannel).Contains(sNo) Then Continue For
                End If
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelCalibInfo(iFileHandle, k, iCalibMode, iPointNum)
                ' A channel with 0 points adds no entries.
                For p As Integer = 0 To iPointNum - 1
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelCalibValue(iFileHandle, k, p, iInput, iOutput)
                    ' Raw values are scaled by the channel's decimals. For example, input 1234
                    ' with 2 decimals gives 1234 / 10 ^ 2 = 12.34.
                    lstCC1.Add(New cls_ListCC1Data With {.iChannelNo = lstChannels(k).iChannelNo, .sChannelName = lstChannels(k).sChannelName, .iCalibMode = iCalibMode, .iCalibPointNo = p + 1,
                                                         .dInputValue = iInput / 10 ^ lstChannels(k).iChannelDecPoint, .dOutputValue = iOutput / 10 ^ lstChannels(k).iChannelDecPoint})
                Next
            Next
        Catch ex As Exception
            strB.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        Return lstCC1
    End Function

End Module
