Imports Microsoft.VisualBasic.Compatibility
Imports System.Text

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' These buffers are shared by every routine in this module. The library fills them ByRef, and
    ''' each call overwrites what the previous call left, so no routine may rely on them after
    ''' another has run.
    ''' </summary>
    Dim serialNo As VB6.FixedLengthString
    Dim startDataNo As DXADVInt64
    Dim endDataNo As DXADVInt64
    Dim startTime As Int32
    Dim startmsec As Int32
    Dim endTime As Int32
    Dim endmsec As Int32
    Dim fileType As Int32
    ''' <summary>
    ''' The comment times are converted with this count, so the connection info must be read before
    ''' the batch comments.
    ''' </summary>
    Dim timeChangeCnt As Int32
    Dim startFactor As Int32
    Dim endFactor As Int32
    Dim GUID() As Byte
    Dim FileNo As Int32
    Dim startAction As Int32
    Dim stopAction As Int32
    Dim startUser As VB6.FixedLengthString
    Dim stopUser As VB6.FixedLengthString
    ''' <summary>
    ''' Zero skips batch names, comments and descriptions, so those ByRef outputs keep whatever the
    ''' caller passed in.
    ''' </summary>
    Dim batchValidFlag As Int32
    Dim batchName As VB6.FixedLengthString
    Dim title As VB6.FixedLengthString
    Dim text As VB6.FixedLengthString
    Dim userName As VB6.FixedLengthString
    Dim comment As VB6.FixedLengthString
    ''' <summary>
    ''' Raw comment time as seconds plus milliseconds, kept in the list rows alongside the converted
    ''' date and time strings.
    ''' </summary>
    Dim CmtTime As Int32
    Dim Cmtmsec As Int32
    Dim chname As VB6.FixedLengthString
    ''' <summary>
    ''' Tag and unit are cleared before each channel read. If the library leaves a field unwritten,
    ''' a value from an earlier channel then cannot carry over.
    ''' </summary>
    Dim tag As VB6.FixedLengthString
    Dim Unit As VB6.FixedLengthString
    Dim min As Double
    Dim max As Double
    Dim Color As Int32
    Dim yAxis As Int32
    Dim mathChNum As Int32
    Dim totalNum As Int32
    Dim measChNum As Int32
    Dim extChNum As Int32
    Dim chType As Int32
    Dim dataType As Int32
    Dim decPnt As Int32
    Dim logMin As Int32
    Dim linScl As Int32
    Dim logMax As Int32
    Dim chIndex As Int32
    Dim lChannelDecPoint As String
    ''' <summary>
    ''' Shared loop counter for both the description loop and the channel loop.
    ''' </summary>
    Dim i As Int32

    ''' <summary>
    ''' With lhandle 0 the file is opened and closed here; any other handle is used as given and
    ''' left open for the caller. The returned list holds three comment rows (numbered 1 to 3, text
    ''' fields blank), then one row per description (numbered from 1, comment fields blank). It
    ''' stays empty when the batch flag is zero. A handle outside the Int32 range makes CInt throw
    ''' before anything is opened, so the error is logged and an empty list comes back. Any other
    ''' exception is logged with its line label and the rows built so far are returned.
    ''' </summary>
    Friend Function DXADVGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, _
                                 ByRef sBatchApplication As String, _
                                  ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, _
                                  ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, _
                                  ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, _
                                  ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, _
                                  ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, _
                                  ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
10:     Dim sBuild As New StringBuilder
20:     sBuild.Append("DllDXADVFileAccess.DXADVGetBatchInfo").AppendLine()
30:     sBuild.Append(sFileName).AppendLine()
40:     Dim ldata As cls_ListBatchData
50:     Dim llistdata As New List(Of cls_ListBatchData)
60:     Dim lCMMTTime As Date

        'Serial-No 20Bytes
        'Starting data no Int64
        'starting date 4
        'starting date msec 4
        'ending datano Int64
        'ending date 4
        'ending date msec 4
        'file type 4
        'time change count 4
        'start factor 4
        'end factor 4
        'GUID 16 bytes blob
        'File No 4

        Try
70:         Dim lhandler As Integer
80:         Dim StringLaenge As Integer
90:         Dim lLotNo As Integer
100:        lhandler = CInt(lhandle)

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
110:        If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandler)
            End If

            'Connection Info
120:        DllDXADVGetCnctInfo(lhandler _
                                    , serialNo.Value _
                                    , startDataNo _
                                    , endDataNo _
                                    , startTime _
                                    , startmsec _
                                    , endTime _
                                    , endmsec _
                                    , fileType _
                                    , timeChangeCnt _
                                    , startFactor _
                                    , endFactor _
                                    , GUID(0) _
                                    , FileNo)

            'Batch Info
130:        DllDXADVGetBatchInfo(lhandler _
                                     , startAction _
                                     , stopAction _
                                     , startUser.Value _
                                     , stopUser.Value _
                                     , batchValidFlag)

140:        sBatchStartUser = fkt_StrFilter(startUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

150:        Select Case startAction
                ' Action codes 1 to 5 map to fixed labels; any other code keeps its number, so 7
                ' becomes "[UNKNOWN-7]".
                Case 1
                    sBatchstartAction = "[KEY]"
160:
                Case 2
                    sBatchstartAction = "[REMOTE]"
170:
                Case 3
                    sBatchstartAction = "[COMMUNICATION]"
180:
                Case 4
                    sBatchstartAction = "[EVENT]"
190:
                Case 5
                    sBatchstartAction = "[SYSTEM IN]"
200:
                Case Else
                    sBatchstartAction = "[UNKNOWN-" & CStr(startAction) & "]"
210:
            End Select

220:        sBatchStopUser = fkt_StrFilter(stopUser.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

230:        Select Case stopAction
                ' Same mapping as the start action, so both ends of a batch show alike and unknown
                ' codes stay visible.
                Case 1
                    sBatchstopAction = "[KEY]"
240:
                Case 2
                    sBatchstopAction = "[REMOTE]"
250:
                Case 3
                    sBatchstopAction = "[COMMUNICATION]"
260:
                Case 4
                    sBatchstopAction = "[EVENT]"
270:
                Case 5
                    sBatchstopAction = "[SYSTEM IN]"
280:
                Case Else
                    sBatchstopAction = "[UNKNOWN-" & CStr(stopAction) & "]"
290:
            End Select

            'Batch Valid Flag
300:        lBatchFlag = batchValidFlag
310:        If batchValidFlag Then

                'Batch Names
320:            DllDXADVGetBatchNames(lhandler _
                                          , batchName.Value _
                                          , lLotNo _
                                          , StringLaenge)

330:            sBatchName = fkt_StrFilter(batchName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
340:            lBatchNo = lLotNo

                'Batch comments
350:            comment = New VB6.FixedLengthString(50)
360:            userName = New VB6.FixedLengthString(20)

370:            Dim lcommentNumber As Integer
380:            For lcommentNumber = 0 To 2
390:                ldata = New cls_ListBatchData
400:                comment.Value = ""
410:                userName.Value = ""
420:                DllDXADVGetBatchComment(lhandler _
                                            , lcommentNumber _
                                            , CmtTime _
                                            , Cmtmsec _
                                            , userName.Value _
                                            , comment.Value)

430:                ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, lCMMTTime, 0, timeChangeCnt _
                                                       , ldata.sBatchCommentDate, "", ldata.sBatchCommentTime, "", "", 0)

440:                ldata.lBatchLotNo = lBatchNo
450:                ldata.lBatchLotNoDigit = StringLaenge
460:                ldata.sBatchName = sBatchName

470:                ldata.lBatchCommentNo = lcommentNumber + 1
480:                ldata.sbatchCoomentUser = fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
490:                ldata.lBatchCommentTimeInSec = CmtTime
500:                ldata.lBatchCommentTimeInMSec = Cmtmsec
510:                ldata.sBatchComment = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

520:                ldata.lBatchTextNo = 0
530:                ldata.sbatchText = ""
540:                ldata.sBatchTextTitel = ""

550:                llistdata.Add(ldata)

560:                Select Case lcommentNumber
                        ' Comment index 0 to 2 fills outputs 1 to 3. The time string comes from
                        ' lCMMTTime.ToString, so its format follows the current culture.
                        Case 0
570:                        sBatchComment1 = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
580:                        sBatchCMMTusername1 = fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
590:                        sBatchCMMTTime1 = lCMMTTime.ToString
600:
                        Case 1
610:                        sBatchComment2 = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
620:                        sBatchCMMTusername2 = fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
630:                        sBatchCMMTTime2 = lCMMTTime.ToString
640:
                        Case 2
650:                        sBatchComment3 = fkt_StrFilter(comment.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
660:                        sBatchCMMTusername3 = fkt_StrFilter(userName.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
670:                        sBatchCMMTTime3 = lCMMTTime.ToString
680:
                    End Select
690:
                Next

                'Batch descriptions
700:            Dim si As Integer
710:            si = DllDXADVGetBatchDescriptionNum(lhandler)

720:            For i = 0 To si - 1
730:                ldata = New cls_ListBatchData
740:                DllDXADVGetBatchDescription(lhandler _
                                                    , i _
                                                    , title.Value _
                                                    , text.Value)

750:                ldata.lBatchLotNo = lBatchNo
760:                ldata.lBatchLotNoDigit = StringLaenge
770:                ldata.sBatchName = sBatchName
780:                ldata.lBatchCommentNo = 0
790:                ldata.sbatchCoomentUser = ""
800:                ldata.sBatchCommentDate = ""
810:                ldata.sBatchCommentTime = ""
820:                ldata.lBatchCommentTimeInSec = 0
830:                ldata.lBatchCommentTimeInMSec = 0
840:                ldata.sBatchComment = ""
850:                ldata.lBatchTextNo = i + 1
860:                ldata.sbatchText = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
870:                ldata.sBatchTextTitel = fkt_StrFilter(title.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
880:                llistdata.Add(ldata)

890:                Select Case i
                        ' Only the first eight descriptions reach sBatchText1 to sBatchText8; any
                        ' further ones appear only in the returned list. The title of the first
                        ' description doubles as sBatchApplication; other titles appear only in
                        ' the list.
                        Case 0
                            sBatchText1 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
900:                        sBatchApplication = fkt_StrFilter(title.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
910:
                        Case 1
                            sBatchText2 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
920:
                        Case 2
                            sBatchText3 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
930:
                        Case 3
                            sBatchText4 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
940:
                        Case 4
                            sBatchText5 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
950:
                        Case 5
                            sBatchText6 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
960:
                        Case 6
                            sBatchText7 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
970:
                        Case 7
                            sBatchText8 = fkt_StrFilter(text.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
980:
                    End Select
990:
                Next
1000:
            End If

            'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
1010:       If lhandle = 0 Then
                'Datei geschlossen
                DllDXADVCloseFile(lhandler)
            End If
            'status message
1020:

        Catch ex As Exception
1030:       sBuild.Append("Error line: " & Err.Erl).AppendLine()
1040:       sBuild.Append(ex.ToString).AppendLine()
1050:       clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1060:
        End Try
1070:   Return llistdata

    End Function

    ''' <summary>
    ''' The channel number is the value Val reads from the name after filtering it to digits; if the
    ''' filter leaves "012", the number is 12. CShort throws above 32767. The error is logged, and
    ''' the outputs after the channel name keep the caller's values.
    ''' </summary>
    Friend Sub DXADVGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0)
10:     Dim sError As New StringBuilder
20:     sError.Append("DllDXADVFileAccess.DXADVGetChDataInfo").AppendLine()
30:     sError.Append(sFileName).AppendLine()
40:     Dim lhandler As Integer

        ' A failure is logged with its line label; outputs not yet assigned when it happens keep
        ' the values the caller passed in.
        Try
            '-----------------------------------------------------------------------------------------------------------
            ' Channel info
            '-----------------------------------------------------------------------------------------------------------
50:
60:         lhandler = CInt(lhandle)

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
70:         If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandler)
            End If

            'Clear tag name
80:         tag.Value = ""
90:         Unit.Value = ""

100:        DllDXADVGetChannelInfo(lhandler _
                          , chIndex _
                          , chType _
                          , dataType _
                          , chname.Value _
                          , tag.Value _
                          , Unit.Value _
                          , decPnt _
                          , min _
                          , max _
                          , Color _
                          , yAxis _
                          , linScl _
                          , logMin _
                          , logMax)

110:        lChannelType = chType
120:        sChannelName = fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
130:        iChannelNo = CShort(Val(fkt_StrFilter(sChannelName, "0123456789", True)))
140:        sChannelTag = fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
150:        sChannelUnit = fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

160:        lChannelDecPoint = decPnt

170:        dChannelMin = min
180:        dChannelMax = max
190:        lChannelColor = Color
200:        lChannelyAxis = yAxis
210:        lChannellinScl = linScl
220:        lChannellogMin = logMin
230:        lChannellogMax = logMax
240:        lChannelDataType = dataType

            'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
250:        If lhandle = 0 Then
                'Datei geschlossen
                DllDXADVCloseFile(lhandler)
            End If
            'status message
260:

        Catch ex As Exception
270:        sError.Append("Error line: " & Err.Erl).AppendLine()
280:        sError.Append(ex.ToString).AppendLine()
290:        clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
300:
        End Try

    End Sub

    ''' <summary>
    ''' Returns one entry per channel, with indexes 0 to measured plus math plus external minus one.
    ''' For example, 8 measured, 2 math and 0 external channels read indexes 0 to 9, and all zero
    ''' counts return an empty list. With lhandle 0 the file is opened here. The close sits after
    ''' the Try, so it still runs when a channel read throws, and the list then holds the channels
    ''' read so far.
    ''' </summary>
    Friend Function DXADVGetChDataInfoEx(ByVal lhandle As Int32, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
10:     Dim sError As New StringBuilder
20:     sError.Append("DLLGXFileAccessFkt.DXADVGetChDataInfoEx").AppendLine()
30:     sError.Append(sFileName).AppendLine()
40:     Dim lchannelInfo As cls_ListChannelInfo
50:     Dim llistchData As New List(Of cls_ListChannelInfo)
60:     Dim lhandlerDataFile As Int32

        ' A blank tag falls back to the channel name, and the tag comment falls back to that tag,
        ' so both are filled for every channel that has a name.
        Try
            'List is filled with the channel informations
70:
80:         Dim lTotalNumChannels As Int32
90:         Dim lChIndex As Int32

            '-----------------------------------------------------------------------------------------------------------
            ' Channel info Datafile
            '-----------------------------------------------------------------------------------------------------------
100:        lhandlerDataFile = lhandle

            'Testen ob Handle übergeben wurde oder die Datei geöffnet werden muß
110:        If lhandle = 0 Then
                'Datei geöffnet
                DllDXADVOpenReadFile(sFileName, lhandlerDataFile)
            End If

120:        DllDXADVGetChannelNumInfo(lhandlerDataFile, totalNum, measChNum, mathChNum, extChNum)

            'Channel Info for each channel
130:
140:        lTotalNumChannels = measChNum + mathChNum + extChNum
150:        For i = 0 To lTotalNumChannels - 1

160:            lchannelInfo = New cls_ListChannelInfo
170:            lChIndex = i

                'Clear tag name
180:            tag.Value = ""
190:            Unit.Value = ""
200:            DllDXADVGetChannelInfo(lhandlerDataFile _
                                           , lChIndex _
                                           , chType _
                                           , dataType _
                                           , chname.Value _
                                           , tag.Value _
                                           , Unit.Value _
                                           , decPnt _
                                           , min _
                                           , max _
                                           , Color _
                                           , yAxis _
                                           , linScl _
                                           , logMin _
                                           , logMax)

210:            lchannelInfo.iChannelType = chType
220:            lchannelInfo.iChannelDataType = dataType
230:            lchannelInfo.iChannelDecPoint = decPnt
240:            lchannelInfo.dChannelMin = min
250:            lchannelInfo.dChannelMax = max
260:            lchannelInfo.iChannelColor = Color

270:            lchannelInfo.sChannelName = fkt_StrFilter(chname.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
280:            lchannelInfo.iChannelNo = CInt(Val(fkt_StrFilter(lchannelInfo.sChannelName, "0123456789", True)))
290:            lchannelInfo.sChannelTag = fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
300:            If lchannelInfo.sChannelTag.Trim.Length = 0 Then lchannelInfo.sChannelTag = lchannelInfo.sChannelName
310:            lchannelInfo.sChannelTagComment = fkt_StrFilter(tag.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
320:            If lchannelInfo.sChannelTagComment.Trim.Length = 0 Then lchannelInfo.sChannelTagComment = lchannelInfo.sChannelTag

330:            lchannelInfo.sChannelUnit = fkt_StrFilter(Unit.Value, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

340:            lchannelInfo.iChannellogMin = logMin
350:            lchannelInfo.iChannellogMax = logMax
360:            lchannelInfo.iChannellinScl = linScl

370:            lchannelInfo.iChannelyAxis = yAxis

380:            llistchData.Add(lchannelInfo)
390:
            Next
            '------------------------------------------------------------------------------------------------------------------------------------------------
400:

        Catch ex As Exception
410:        sError.Append("Error line: " & Err.Erl).AppendLine()
420:        sError.Append(ex.ToString).AppendLine()
430:        clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
440:
        End Try

        'Testen ob Handle übergeben wurde oder die Datei wieder geschlossen werden muß
450:    If lhandle = 0 Then
            'Datei geschlossen
            DllDXADVCloseFile(lhandlerDataFile)
        End If

460:    Return llistchData
    End Function

End Module
