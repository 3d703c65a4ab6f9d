' Declares the native reader for DXADV data files and reads their electronic signatures into
' cls_ListSign entries. DXADVGetSignEx opens the file when no handle is given and reads connection
' info into module-level fields. It then asks the library for the signature count and fetches each
' signature into the shared status, time and fixed-length text buffers before copying them into a
' new list entry. Each signature's seconds and milliseconds go through
' ConvertRecorderTimeInSecToDateTime, which uses DllDXADVtoDateTime to build a DateTime and
' culture-formatted date and time strings. Both methods catch every exception, write it with a
' step marker to the event log and still return.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions


Partial Module DllDXADVFileAccess

#Region "YADV DLL"

#Region "Types"
	''' <summary>
	''' Two 32-bit halves, low first, laid out sequentially so the library can fill a 64-bit number
	''' through a ByRef argument such as startDataNo or writeGroup.
	''' </summary>
	Public Structure DXADVInt64
		Dim low As Integer
		Dim high As Integer
	End Structure

#End Region

#Region "Variables"
	''' <summary>
	''' Output slots reused for every signature that DllDXADVGetSignatureInfo reads; their values
	''' hold only until the next call overwrites them, so DXADVGetSignEx copies them into each list
	''' entry straight away.
	''' </summary>
	Private status As Integer
	Private signTime As Integer
	Private signmsec As Integer
#End Region

#Region "DLL Functions"

	''' <summary>
	''' Handle is an output: the library writes the handle that every other call here takes, and
	''' DllDXADVCloseFile releases it.
	''' </summary>
	Friend Declare Function DllDXADVOpenReadFile Lib "DllDXADVFileAccess" (ByVal Filename As String, ByRef Handle As Integer) As Integer
	Friend Declare Sub DllDXADVCloseFile Lib "DllDXADVFileAccess" (ByRef Handle As Integer)
	''' <summary>
	''' guid is ByRef Byte, so the caller passes the first element of its array (GUID(0)) and the
	''' library writes from that address; serialNo is a text buffer filled like the other ByVal
	''' String outputs.
	''' </summary>
	Friend Declare Function DllDXADVGetCnctInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef startDataNo As DXADVInt64, ByRef endDataNo As DXADVInt64, ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, ByRef fileNo As Integer) As Integer

	''' <summary>
	''' converts seconds to year, month, day, hour, minute, second
	''' </summary>
	Friend Declare Sub DllDXADVtoDateTime Lib "DllDXADVFileAccess" (ByVal time As Integer, ByRef pYear As Integer, ByRef pMonth As Integer, ByRef pDay As Integer, ByRef pHour As Integer, ByRef pMinute As Integer, ByRef pSecond As Integer)

	''' <summary>
	''' The count written to num bounds the Index passed to DllDXADVGetSignatureInfo; DXADVGetSignEx
	''' loops from 0 to num - 1.
	''' </summary>
	Friend Declare Function DllDXADVGetSignatureNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetSignatureInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef status As Integer, ByVal userName As String, ByVal comment As String, ByRef signTime As Integer, ByRef signmsec As Integer) As Integer

	''' <summary>
	''' Text outputs are ByVal Strings like those above: a char buffer of the string's length that
	''' the library fills and VB copies back (callers pass FixedLengthString.Value). Data outputs
	''' take the first element of the caller's array; the library writes num values from there.
	''' </summary>
	Friend Declare Function DllDXADVGetSampleDataInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trigmsec As Integer, ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmEventNum As Integer, ByRef alarmLevelNum As Integer) As Integer
	Friend Declare Function DllDXADVGetChannelNumInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer) As Integer
	Friend Declare Function DllDXADVGetChannelInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal chname As String, ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, ByRef logMax As Integer) As Integer
	Friend Declare Function DllDXADVGetShortData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Short, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
	Friend Declare Function DllDXADVGetLongData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal minMax As Integer, ByVal num As Integer, ByRef data As Integer, ByRef startTime As Integer, ByRef startmsec As Integer) As Integer
	Friend Declare Function DllDXADVGetAlarmData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal startIdx As Integer, ByVal num As Integer, ByRef data As Byte) As Integer
	Friend Declare Function DllDXADVGetAlarmEventData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIndex As Integer, ByRef scanDataNo As Integer, ByRef alarmTime As Integer, ByRef alarmmsec As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef action As Integer) As Integer
	Friend Declare Function DllDXADVGetMessageNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetMessage Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As DXADVInt64, ByRef msgTime As Integer, ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
	Friend Declare Function DllDXADVGetBatchInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
	Friend Declare Function DllDXADVGetBatchNames Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
	Friend Declare Function DllDXADVGetBatchComment Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef cmtTime As Integer, ByRef cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
	''' <summary>
	''' Unlike the other count functions, this one returns the count as its result rather than
	''' through a ByRef num.
	''' </summary>
	Friend Declare Function DllDXADVGetBatchDescriptionNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer) As Integer
	Friend Declare Function DllDXADVGetBatchDescription Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
	Friend Declare Function DllDXADVGetFileInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal deviceType As String, ByVal fileMessage As String, ByRef crcStatus As Integer, ByRef blockNum As Integer) As Integer
	Friend Declare Function DllDXADVGetGroupNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetGroupInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal groupName As String, ByRef chNum As Integer) As Integer
	Friend Declare Function DllDXADVGetGroupChannel Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal groupIndex As Integer, ByVal chIdxInGrp As Integer, ByRef chIndex As Integer) As Integer
	Friend Declare Function DllDXADVGetUserNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetUserInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal userName As String, ByVal userID As String, ByVal userPW As String) As Integer
	Friend Declare Function DllDXADVGetLogNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetLogInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef factor As Integer, ByVal userName As String, ByVal detail As String, ByRef logTime As Integer, ByRef logmsec As Integer) As Integer
	Friend Declare Function DllDXADVGetChannelCalibInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByRef calibMode As Integer, ByRef calibPointNum As Integer) As Integer
	Friend Declare Function DllDXADVGetChannelCalibValue Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal chIndex As Integer, ByVal calibPtIdx As Integer, ByRef inputCalibValue As Integer, ByRef outputCalibValue As Integer) As Integer
	Friend Declare Function DllDXADVGetSettingNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
	Friend Declare Function DllDXADVGetSetting Lib "DllDXADVFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal command As String) As Integer

#End Region
#Region "DLL Variables"
	''' <summary>
	''' Text buffers for DllDXADVGetSignatureInfo; their fixed length sets how many characters the
	''' library can write back, and DXADVGetSignEx filters and trims what comes back.
	''' </summary>
	Private signUserName As VB6.FixedLengthString
	Private signComment As VB6.FixedLengthString

#End Region

	''' <summary>
	''' Returns one cls_ListSign per signature in file order, with SignNo counting from 1. A nonzero
	''' lhandle is used as is and left open; with lhandle = 0 the method opens sFileName itself and
	''' closes that handle before returning. When a signature read fails, the exception is logged
	''' and the list holds only the signatures read before it.
	''' </summary>
	Friend Function DXADVGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)

		Dim clsListSign As cls_ListSign
		Dim lstListSign As List(Of cls_ListSign)
		Dim lfilehandle As Integer
		' lRow is a step marker updated before each statement; the catch block logs its last value
		' so a failure can be traced to the step that raised it.
		Dim lRow As Integer = 10
		Dim sBuild As StringBuilder
		Dim iCount As Integer

		lRow = 20
		lstListSign = New List(Of cls_ListSign)
		lRow = 30
		sBuild = New StringBuilder
		lRow = 40
		sBuild.Append("DllDXADVFileAccess.DXADVGetSignEx").AppendLine()
		lRow = 50
		sBuild.Append(sFileName).AppendLine()
		lRow = 60

		lRow = 70

		Try
			lRow = 80
			iCount = 0
			lRow = 90
			msgStr.Value = ""
			lRow = 100
			userName.Value = ""
			lRow = 110
			lfilehandle = lhandle
			lRow = 120
			' Zero means no caller handle, so the file is opened by name here; the same test after
			' the Try block decides whether to close it.
			If (lhandle = 0) Then
				DllDXADVOpenReadFile(sFileName, lfilehandle)
			End If
			lRow = 130
			' Fills the module-level connection fields; timeChangeCnt from this call is handed to
			' the time conversion for every signature.
			DllDXADVGetCnctInfo(lfilehandle, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
			lRow = 140
			DllDXADVGetSignatureNum(lfilehandle, iCount)
			lRow = 150
			lstListSign.Clear()
			lRow = 160
			' With a count of 0 the loop body never runs and an empty list is returned.
			For iIndex As Integer = 0 To iCount - 1
				lRow = 170

				clsListSign = New cls_ListSign

				lRow = 180
				' The throw leaves the loop for the catch block, so later signatures are skipped
				' but entries already added stay in the returned list.
				If DllDXADVGetSignatureInfo(lfilehandle, iIndex, status, signUserName.Value, signComment.Value, signTime, signmsec) <> 0 Then Throw New IO.IOException("DllDXADVGetSignatureInfo cannot read signature " & iIndex)
				lRow = 190

				clsListSign.SignNo = iIndex + 1

				lRow = 200
				clsListSign.lSignStatus = status

				lRow = 210
				' Maps the library's status code to text: -1 Unsigned, 1 Pass, 2 Fail, any other
				' value unknown; the raw code stays in lSignStatus.
				Select Case status
					Case -1
						clsListSign.sSignStatus = "Unsigned"
						lRow = 220
					Case 1
						clsListSign.sSignStatus = "Pass"
						lRow = 230
					Case 2
						clsListSign.sSignStatus = "Fail"
						lRow = 240
					Case Else
						clsListSign.sSignStatus = "unknown"
						lRow = 250
				End Select

				lRow = 260

				clsListSign.sSignComment = Trim(DllDXFileAccess.fkt_StrFilter(signComment.Value, sTextChars, True))

				lRow = 270

				clsListSign.sSignUser = Trim(DllDXFileAccess.fkt_StrFilter(signUserName.Value, sTextChars, True))

				lRow = 280

				lRow = 290

				' Passes 0 as the daylight flag, so the converter skips its flag branch; the date,
				' millisecond time and plain time strings come back through the ByRef arguments
				' into this entry.
				ConvertRecorderTimeInSecToDateTime(signTime, signmsec, Nothing, 0, timeChangeCnt, clsListSign.sSignDate, clsListSign.sSignTimeWithMsec, clsListSign.sSignTime)

				lRow = 300
				clsListSign.lTimeInSec = signTime


				lRow = 310
				' Joins the seconds with the milliseconds padded to three digits, e.g. signTime
				' 1000 and signmsec 5 give "1000" & "005" = 1000005, which equals signTime * 1000
				' + signmsec for non-negative seconds and msec 0 to 999.
				clsListSign.lTimeInMSec = CLng(signTime.ToString & signmsec.ToString("000"))

				lRow = 320
				lstListSign.Add(clsListSign)

				lRow = 330
			Next

			lRow = 340
		Catch ex As Exception
			sBuild.Append("Error line: " & lRow).AppendLine()
			lRow = 350
			lRow = 360
			sBuild.Append(ex.ToString).AppendLine()
			lRow = 370
			mod_globalvariable.clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
			lRow = 380
		End Try

		lRow = 390
		' Runs after the Try block, so a handle opened here is closed even when a signature read
		' failed.
		If (lhandle = 0) Then
			DllDXADVCloseFile(lfilehandle)
		End If

		lRow = 400

		Return lstListSign

	End Function

	''' <summary>
	''' Converts a recorder time in seconds plus milliseconds into a DateTime and several strings
	''' formatted with the current culture, all returned through ByRef arguments. The return value
	''' is 0 on success and on failure alike. A failure, such as a millisecond value above 999,
	''' shows only in the event log, and outputs set before the failing step keep their values.
	''' </summary>
	Friend Function ConvertRecorderTimeInSecToDateTime(ByVal iTimeSec_IN As Integer, ByVal iTimeMsec_IN As Integer, ByRef dDateTime As DateTime, ByRef lDayLightSettingFlag As Integer, ByRef gxTimeZone As Integer, Optional ByRef sDate As String = "", Optional ByRef sTimeHHMMSSMM As String = "", Optional ByRef sTimeHHMMSS As String = "", Optional ByRef sDateTimeHHMMSS As String = "", Optional ByRef sMsec As String = "", Optional ByRef iDateTimeToUnixTimestamp As Integer = 0) As Integer

		Dim sBuild As StringBuilder
		Dim lRowNumber As Integer = 10

		Dim iRetCode As Integer

		Dim lYear As Integer
		Dim lMonth As Integer
		Dim lDay As Integer
		Dim lHour As Integer
		Dim lMinute As Integer
		Dim lSecond As Integer
		Dim lMsec As Integer

		sBuild = New StringBuilder
		lRowNumber = 20
		sBuild.Append("DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime").AppendLine()
		lRowNumber = 30

		iRetCode = 0
		lRowNumber = 40

		Try
			lRowNumber = 50

			lRowNumber = 60
			' DXADVGetSignEx passes 0 here, so on that path only the conversion below runs.
			If lDayLightSettingFlag = 1 Then
				lRowNumber = 70

				DllDXADVtoDateTime(iTimeSec_IN, lYear, lMonth, lDay, lHour, lMinute, lSecond)

				lRowNumber = 80

				dDateTime = New DateTime(lYear, lMonth, lDay, lHour, lMinute, lSecond, lMsec)

				lRowNumber = 90

				If Val(dDateTime.ToString("zzzz").Substring(0, 3)) = 2 Then
					lRowNumber = 100
					iTimeSec_IN = iTimeSec_IN
					lRowNumber = 110
				Else
					lRowNumber = 120
					iTimeSec_IN = iTimeSec_IN
					lRowNumber = 130
				End If
				lRowNumber = 140
			End If

			lRowNumber = 150

			DllDXADVtoDateTime(iTimeSec_IN, lYear, lMonth, lDay, lHour, lMinute, lSecond)

			lRowNumber = 160

			' The "000" format pads to three digits, e.g. 7 becomes "007" in sMsec and CInt turns
			' it back into 7; a value outside 0 to 999 makes the DateTime constructor throw into
			' the catch block.
			sMsec = iTimeMsec_IN.ToString("000")

			lRowNumber = 170
			lMsec = CInt(sMsec)

			lRowNumber = 180

			dDateTime = New DateTime(lYear, lMonth, lDay, lHour, lMinute, lSecond, lMsec)

			lRowNumber = 190

			sDate = dDateTime.ToShortDateString

			lRowNumber = 200

			sTimeHHMMSS = dDateTime.ToLongTimeString

			lRowNumber = 210
			Dim sTimeFormat As String = DateTimeFormatInfo.CurrentInfo.LongTimePattern

			lRowNumber = 220
			' Inserts milliseconds after the seconds field of the culture's long time pattern,
			' e.g. "HH:mm:ss" becomes "HH:mm:ss.fff" and "h:mm:ss tt" becomes "h:mm:ss.fff tt".
			' ":ss" is tried first so a two-digit seconds field is not split. A pattern without a
			' colon before the seconds gets no milliseconds.
			sTimeFormat = Regex.Replace(sTimeFormat, "(:ss|:s)", "$1.fff")

			lRowNumber = 230
			' For 14:05:09 and 7 ms under the pattern "HH:mm:ss.fff" this yields "14:05:09.007".
			sTimeHHMMSSMM = dDateTime.ToString(sTimeFormat)

			lRowNumber = 240
			sDateTimeHHMMSS = sDate & " " & sTimeHHMMSS
			lRowNumber = 250
			iDateTimeToUnixTimestamp = cls_convert.DateTimeToUnixTimestamp(dDateTime)
			lRowNumber = 260
		Catch ex As Exception
			lRowNumber = 270
			sBuild.Append("iTimeSec_IN: " & iTimeSec_IN.ToString).AppendLine()
			lRowNumber = 280
			sBuild.Append("iTimeMsec_IN: " & iTimeMsec_IN.ToString).AppendLine()
			lRowNumber = 290
			sBuild.Append("Error line: " & Err().Erl).AppendLine()
			lRowNumber = 300
			sBuild.Append(ex.ToString).AppendLine()
			lRowNumber = 310
			mod_globalvariable.clsLog.Eventlog(sBuild, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
			lRowNumber = 320
		End Try

		lRowNumber = 330
		Return iRetCode

	End Function

#End Region

End Module
