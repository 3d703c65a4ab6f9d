Imports System
Imports System.Text

Imports norviza.Sessiondata
Imports System.Reflection
Imports System.Runtime.InteropServices


Partial Module DLLGXFileAccessFkt
    Private dy_iErrStatus As Integer
    Private j As Integer
    Private i As Integer
    Private gl_lDayLightSettingFlag As Integer

    Friend Sub sub_GXClearValues()

    End Sub


    ''' <summary>
    ''' Builds one entry per group index and fills the ByRef arrays, which may be passed as Nothing
    ''' because ReDim Preserve creates them. Entries are indexed by group position j, so slots for
    ''' skipped groups keep their default values.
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
        Dim lstGroups As New List(Of cls_ListGroups)
        iStep = 60
        Dim clGrp As cls_ListGroups

        Try
            iStep = 70
            Dim chNo As Short
            iStep = 80
            Dim grpNo As Integer
            iStep = 90

            iStep = 100
            Dim iFileHandle As Integer = lhandle
            iStep = 110
            ' A handle of 0 means this function opens the file itself and closes it at the end. A
            ' nonzero handle belongs to the caller and is left open.
            If lhandle = 0 Then
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If

            iStep = 120

            Dim j As Integer = 0
            iStep = 130

            iStep = 140
            ' The group count lands in the shared field DLLGXFileAccess.groupNum. A count of 0
            ' skips the loop and returns an empty list.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupNum(iFileHandle, DLLGXFileAccess.groupNum)

            iStep = 150
            For j = 0 To DLLGXFileAccess.groupNum - 1
                iStep = 160
                clGrp = New cls_ListGroups
                iStep = 170
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupInfo(iFileHandle, j, DLLGXFileAccess.grpValidFlag, _
                    DLLGXFileAccess.grpNo, DLLGXFileAccess.chNumInGrp, DLLGXFileAccess.groupName)
                iStep = 180
                If DLLGXFileAccess.grpValidFlag <> 0 Then

                    iStep = 190
                    ' Preserve keeps the entries of earlier groups while each array grows to j + 1
                    ' elements.
                    ReDim Preserve arGroupName(j)

                    iStep = 200
                    ReDim Preserve arGroupChannelCount(j)

                    iStep = 210
                    ReDim Preserve arGroupChannel(j)

                    iStep = 220
                    arGroupName(j) = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                            "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

                    iStep = 230
                    arGroupChannelCount(j) = DLLGXFileAccess.chNumInGrp

                    iStep = 240
                    ' The group number here is the 1-based position, for example index 2 gives 3.
                    ' GXGetGroupInfoEx uses the number reported by the library instead.
                    clGrp.lGroupNo = j + 1
                    iStep = 250
                    clGrp.sGroupName = arGroupName(j)
                    iStep = 260
                    clGrp.lGroupChannelCount = DLLGXFileAccess.chNumInGrp
                    iStep = 270
                End If

                Dim i As Int32
                Dim k As Int32

                Dim iTmp As Integer
                ' The channel query takes the zero-based group position, not the group number the
                ' library returned.
                grpNo = j
                iStep = 280
                For i = 0 To DLLGXFileAccess.chNumInGrp - 1
                    iStep = 290
                    k = i
                    iStep = 300
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupChInfo(iFileHandle, _
                        grpNo, k, DLLGXFileAccess.chIdxInFile, DLLGXFileAccess.chShow, DLLGXFileAccess.chMin, _
                        DLLGXFileAccess.chMax, DLLGXFileAccess.zoneMin, DLLGXFileAccess.zoneMax, _
                        DLLGXFileAccess.tripShow01, DLLGXFileAccess.tripColor01, DLLGXFileAccess.tripValue01, _
                        DLLGXFileAccess.tripShow02, DLLGXFileAccess.tripColor02, DLLGXFileAccess.tripValue02, _
                        DLLGXFileAccess.tripShow03, DLLGXFileAccess.tripColor03, DLLGXFileAccess.tripValue03, _
                        DLLGXFileAccess.tripShow04, DLLGXFileAccess.tripColor04, DLLGXFileAccess.tripValue04, _
                        DLLGXFileAccess.chColor, DLLGXFileAccess.yAxisShow, DLLGXFileAccess.yAxisType)

                    iStep = 310
                    ' A negative file index means the slot holds no channel, so no channel info is
                    ' read and nothing is appended.
                    If DLLGXFileAccess.chIdxInFile >= 0 Then
                        iStep = 320
                        iTmp = DLLGXFileAccess.chIdxInFile

                        iStep = 330
                        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, DLLGXFileAccess.chIdxInFile, _
                                                DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, _
                                                DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, _
                                                DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, _
                                                DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, _
                                                DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

                        iStep = 340
                        DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                        iStep = 350
                        ' Val reads the leading number of the filtered text and yields 0 when
                        ' there is none. Assigning to Short throws an OverflowException above
                        ' 32767, which ends the scan through the Catch block.
                        chNo = Val(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                "0123456789", True))
                        iStep = 360
                        ' The list keeps a trailing comma, for example "1,2,5,".
                        arGroupChannel(j) &= chNo & ","
                        iStep = 370
                    End If
                    iStep = 380
                Next
                iStep = 390

                clGrp.sGroupChannelList = arGroupChannel(j)
                iStep = 400
                lstGroups.Add(clGrp)
                iStep = 410
            Next
            iStep = 420
            If lhandle = 0 Then
                DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
            End If
            iStep = 430
        Catch ex As Exception
            iStep = 440
            ' The log entry carries the function name, the file name and the full exception text.
            strB.Append("Error line: " & Err.Erl).AppendLine()
            iStep = 450
            strB.Append(ex.ToString).AppendLine()
            iStep = 460
            clsLog.Eventlog(strB, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            iStep = 470
        End Try
        ' After an exception, the groups collected before the failure are still returned.
        Return lstGroups
    End Function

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

        Try
            iStep = 70
            Dim chNo As Short
            iStep = 80
            Dim grpNo As Integer
            iStep = 90

            iStep = 100
            Dim iFileHandle As Integer = lhandle
            iStep = 110
            If lhandle = 0 Then
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If

            iStep = 120
            Dim sTmpGroupChannelListName As String = ""
            Dim sTmpGroupChannelList As String = ""
            iStep = 130
            Dim j As Integer = 0
            iStep = 140
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupNum(iFileHandle, DLLGXFileAccess.groupNum)

            iStep = 150
            For j = 0 To DLLGXFileAccess.groupNum - 1
                ' These shared fields are reset so a group whose query leaves them unset does not
                ' inherit the previous group's name, number or channel count.
                DLLGXFileAccess.chNumInGrp = 0
                DLLGXFileAccess.groupName = ""
                DLLGXFileAccess.grpNo = 0
                iStep = 170
                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupInfo(iFileHandle, j, DLLGXFileAccess.grpValidFlag, _
                    DLLGXFileAccess.grpNo, DLLGXFileAccess.chNumInGrp, DLLGXFileAccess.groupName)
                iStep = 180
                ' Only a positive flag counts here, and invalid groups produce no list entry at
                ' all.
                If DLLGXFileAccess.grpValidFlag > 0 Then
                    iStep = 160
                    clGrp = New cls_ListGroups
                    sTmpGroupChannelListName = ""
                    sTmpGroupChannelList = ""

                    iStep = 240
                    ' Unlike GXGetGroupInfo, the group number comes from the library rather than
                    ' from the position.
                    clGrp.lGroupNo = DLLGXFileAccess.grpNo
                    iStep = 250
                    clGrp.sGroupName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.groupName, _
                                                        "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

                    Dim i As Int32
                    Dim k As Int32

                    Dim sTmpChannelName As String
                    grpNo = j
                    ' The count covers only channels actually listed, not chNumInGrp. Slots
                    ' without a channel, numbers of 0 and repeats are left out.
                    clGrp.lGroupChannelCount = 0
                    iStep = 280
                    For i = 0 To DLLGXFileAccess.chNumInGrp - 1
                        sTmpChannelName = ""
                        chNo = 0
                        iStep = 290
                        k = i
                        iStep = 300
                        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetGroupChInfo(iFileHandle, _
                            grpNo, k, DLLGXFileAccess.chIdxInFile, DLLGXFileAccess.chShow, DLLGXFileAccess.chMin, _
                            DLLGXFileAccess.chMax, DLLGXFileAccess.zoneMin, DLLGXFileAccess.zoneMax, _
                            DLLGXFileAccess.tripShow01, DLLGXFileAccess.tripColor01, DLLGXFileAccess.tripValue01, _
                            DLLGXFileAccess.tripShow02, DLLGXFileAccess.tripColor02, DLLGXFileAccess.tripValue02, _
                            DLLGXFileAccess.tripShow03, DLLGXFileAccess.tripColor03, DLLGXFileAccess.tripValue03, _
                            DLLGXFileAccess.tripShow04, DLLGXFileAccess.tripColor04, DLLGXFileAccess.tripValue04, _
                            DLLGXFileAccess.chColor, DLLGXFileAccess.yAxisShow, DLLGXFileAccess.yAxisType)

                        iStep = 310
                        If DLLGXFileAccess.chIdxInFile >= 0 Then
                            iStep = 320
                            Dim iTmp As Integer = DLLGXFileAccess.chIdxInFile

                            iStep = 330
                            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, DLLGXFileAccess.chIdxInFile, _
                                                    DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, _
                                                    DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, _
                                                    DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, _
                                                    DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, _
                                                    DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

                            iStep = 340
                            sTmpChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                    "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                            iStep = 350
                            chNo = Val(DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, _
                                                    "0123456789", True))
                            ' A name without digits gives 0 and is not listed.
                            If chNo > 0 Then
                                ' The test looks for the number followed by a comma anywhere in
                                ' the list text. A number already listed is not added or counted
                                ' again, and its name is also dropped.
                                If sTmpGroupChannelList.Contains(chNo & ",") = False Then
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
                    ' The trailing comma is cut off, so "1,2,5," becomes "1,2,5". An empty list
                    ' stays empty.
                    sTmpGroupChannelListName = IIf(sTmpGroupChannelListName.EndsWith(","), sTmpGroupChannelListName.Substring(0, sTmpGroupChannelListName.Length - 1), sTmpGroupChannelListName)
                    iStep = 382
                    sTmpGroupChannelList = IIf(sTmpGroupChannelList.EndsWith(","), sTmpGroupChannelList.Substring(0, sTmpGroupChannelList.Length - 1), sTmpGroupChannelList)
                    iStep = 390
                    clGrp.sGroupChannelList = sTmpGroupChannelList
                    iStep = 391
                    clGrp.sGroupChannelListName = sTmpGroupChannelListName
                    ' Demo mode replaces only the three text fields after they are built. Group
                    ' number and channel count still show real values.
                    If bDemoVersion = True Then
                        clGrp.sGroupName = "DEMO"
                        iStep = 392
                        clGrp.sGroupChannelList = "DEMO"
                        iStep = 393
                        clGrp.sGroupChannelListName = "DEMO"
                    End If
                    iStep = 400
                    lstGroups.Add(clGrp)
                    iStep = 270
                End If
                iStep = 410
            Next
            iStep = 420
            ' The file is closed only when this function opened it.
            If lhandle = 0 Then
                DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
            End If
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
        Return lstGroups
    End Function

End Module
