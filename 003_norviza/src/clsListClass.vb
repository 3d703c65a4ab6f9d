''' <summary>
''' Plain data holders for the rows of the program's lists: alarms, batch data, measured values,
''' channel settings, events, display groups, signatures, operation log records and calibration
''' points. Each class only carries public fields and computes nothing. No class shares state with
''' another. The alarm, batch, measurement and group classes implement ICloneable so a caller can
''' copy a row. The first two copy each field by hand into a new instance, and the other two use
''' MemberwiseClone. The remaining classes have no copy method, so passing one hands over the same
''' instance.
''' </summary>
Public Class cls_ListAlarmValues
    Implements System.ICloneable
    Public alarmNo As Integer
    Public lAlarmChannelNo As Integer
    Public sAlarmChannelName As String
    Public lAlarmStartNo As Integer
    Public sAlarmStartDate As String
    Public sAlarmStartTime As String
    ''' <summary>
    ''' Start and end times are held both as display strings and as separate second and millisecond
    ''' numbers, and Clone copies all of them as they are.
    ''' </summary>
    Public lAlarmStartTimeInSec As Long
    Public lAlarmStartTimeInMSec As Long
    Public lAlarmEndNo As Integer
    Public sAlarmEndDate As String
    Public sAlarmEndTime As String
    Public lAlarmEndTimeInSec As Long
    Public lAlarmEndTimeInMSec As Long
    Public sAlarmType As String
    Public sAlarmTypeShort As String
    Public lAlarmLevel As Integer
    Public sAlarmAction As String
    Public lAlarmSerial As Integer

    Public sAlarmStartTimeWithMsec As String
    Public sAlarmEndTimeWithMsec As String
    ''' <summary>
    ''' Builds a new instance and assigns the 20 fields one by one. Numbers are copied by value.
    ''' Strings are immutable, so reassigning a string in the copy leaves the original unchanged. A
    ''' field added to the class must also be added here, or the copy keeps 0 or Nothing for it.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim cloneVariable As New cls_ListAlarmValues
        cloneVariable.alarmNo = Me.alarmNo
        cloneVariable.lAlarmChannelNo = Me.lAlarmChannelNo
        cloneVariable.sAlarmChannelName = Me.sAlarmChannelName
        cloneVariable.lAlarmStartNo = Me.lAlarmStartNo
        cloneVariable.sAlarmStartDate = Me.sAlarmStartDate
        cloneVariable.sAlarmStartTime = Me.sAlarmStartTime
        cloneVariable.lAlarmStartTimeInSec = Me.lAlarmStartTimeInSec
        cloneVariable.lAlarmStartTimeInMSec = Me.lAlarmStartTimeInMSec
        cloneVariable.lAlarmEndNo = Me.lAlarmEndNo
        cloneVariable.sAlarmEndDate = Me.sAlarmEndDate
        cloneVariable.sAlarmEndTime = Me.sAlarmEndTime
        cloneVariable.lAlarmEndTimeInSec = Me.lAlarmEndTimeInSec
        cloneVariable.lAlarmEndTimeInMSec = Me.lAlarmEndTimeInMSec
        cloneVariable.sAlarmType = Me.sAlarmType
        cloneVariable.sAlarmTypeShort = Me.sAlarmTypeShort
        cloneVariable.lAlarmLevel = Me.lAlarmLevel
        cloneVariable.sAlarmAction = Me.sAlarmAction
        cloneVariable.lAlarmSerial = Me.lAlarmSerial
        cloneVariable.sAlarmStartTimeWithMsec = Me.sAlarmStartTimeWithMsec
        cloneVariable.sAlarmEndTimeWithMsec = Me.sAlarmEndTimeWithMsec
        Return cloneVariable
    End Function

End Class
Public Class cls_ListBatchData
    Implements System.ICloneable
    Public lBatchLotNo As Integer
    Public lBatchLotNoDigit As Integer
    Public sBatchName As String
    Public lBatchCommentNo As Integer
    Public sbatchCoomentUser As String
    Public sBatchCommentDate As String
    Public sBatchCommentTime As String
    Public lBatchCommentTimeInSec As Long
    Public lBatchCommentTimeInMSec As Long
    Public sBatchComment As String
    Public lBatchTextNo As Integer
    Public sbatchText As String
    Public sBatchTextTitel As String

    ''' <summary>
    ''' Copies the 13 batch fields by hand, including sbatchCoomentUser under that exact name. A
    ''' field added to the class but not listed here comes back as 0 or Nothing in the copy.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim cloneVariable As New cls_ListBatchData
        cloneVariable.lBatchLotNo = Me.lBatchLotNo
        cloneVariable.lBatchLotNoDigit = Me.lBatchLotNoDigit
        cloneVariable.sBatchName = Me.sBatchName
        cloneVariable.lBatchCommentNo = Me.lBatchCommentNo
        cloneVariable.sbatchCoomentUser = Me.sbatchCoomentUser
        cloneVariable.sBatchCommentDate = Me.sBatchCommentDate
        cloneVariable.sBatchCommentTime = Me.sBatchCommentTime
        cloneVariable.lBatchCommentTimeInSec = Me.lBatchCommentTimeInSec
        cloneVariable.lBatchCommentTimeInMSec = Me.lBatchCommentTimeInMSec
        cloneVariable.sBatchComment = Me.sBatchComment
        cloneVariable.lBatchTextNo = Me.lBatchTextNo
        cloneVariable.sbatchText = Me.sbatchText
        cloneVariable.sBatchTextTitel = Me.sBatchTextTitel

        Return cloneVariable
    End Function

End Class

''' <summary>
''' One measured sample of one channel, as the readers' GetMeasDataEx lists return it. All fields
''' are numbers, dates or strings, so MemberwiseClone gives an independent copy.
''' </summary>
Public Class cls_ListMeasurementValues
    Implements System.ICloneable
    Public MeasurementIndex As Integer
    Public Channel As Integer
    Public ChannelIndex As Integer
    Public AlarmStatus As Integer
    Public DecPoint As Integer
    Public ValueMin As Double
    Public ValueMax As Double
    ''' <summary>
    ''' Typed Object, so MemberwiseClone copies the reference, and a mutable object held here is the
    ''' same instance in the clone and the original.
    ''' </summary>
    Public ValueMinObj As Object
    Public ValueMaxObj As Object
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public lTimeInSecMsec As Long
    Public sDate As String
    Public sTime As String
    Public sTimeEasy As String
    Public sTimeMsec As String
    Public sDateTime As String
    ''' <summary>
    ''' Date is a value type, so MemberwiseClone copies it outright.
    ''' </summary>
    Public dtDateTime As Date
    Public sChannelName As String
    Public sChannelTAG As String
    Public sChannelTAGComment As String
    Public sChannelUnit As String
    Public sChannelTyp As String
    Public lChannelTyp As Integer
    Public lSerial As Long
    Public lEventMessageNo As Integer
    Public lEventUserInfo As Integer
    Public sEventStr As String
    Public sEventUser As String
    Public sEventActDataType As String

    ''' <summary>
    ''' MemberwiseClone copies every field, including ones added later, so this method needs no
    ''' upkeep when fields change, unlike the hand-written copies above.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class

''' <summary>
''' Has no Clone, so code that edits an instance changes it for every holder of that reference.
''' </summary>
Public Class cls_ListMeasurementChannelInfo
    Public iChannelIndex As Integer
    Public iChannelNo As Integer
    Public iChannelTyp As Integer
    ''' <summary>The factor 10 ^ decimal places, e.g. 100 for 2 decimals.</summary>
    Public iDecPoint As Integer
    Public ilinScale As Integer
    Public iScaleMin As Double
    Public iScaleMax As Double
    Public iLogMin As Integer
    Public iLogMax As Integer
    Public iyAxis As Integer
    Public sChannelName As String
    Public sChannelTAG As String
    Public sChannelTAGComment As String
    Public sChannelUnit As String
End Class

''' <summary>
''' The sEventAct* fields and lActTimeInMSec carry a second date and time alongside sEventDate,
''' sEventTime and lTimeInSec/lTimeInMSec.
''' </summary>
Public Class cls_ListEvents
    Public EventNo As Integer
    Public lEventScanNo As Integer
    Public lEventMessageNo As Integer
    Public lEventMsgSerial As Integer
    Public lEventUserInfo As Integer
    Public lEventGroupID As Integer
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public lActTimeInMSec As Long
    Public sEventStr As String
    Public sEventUser As String
    Public sEventActDataType As String
    Public sEventDate As String
    Public sEventTime As String
    Public sEventTimeWithMsec As String
    Public sEventActDate As String
    Public sEventActTime As String
    Public sEventActTimeWithMsec As String
    Public sEventGroupName As String
End Class

''' <summary>
''' A display group: sGroupChannelList holds its channel numbers ("1,2,5"), sGroupChannelListName
''' their names in the same order.
''' </summary>
Public Class cls_ListGroups
    Implements System.ICloneable
    Public lGroupNo As Integer
    Public sGroupName As String
    Public lGroupChannelCount As Integer
    Public sGroupChannelList As String
    Public sGroupChannelListName As String

    ''' <summary>
    ''' All five fields are an Integer or strings, so this shallow copy acts as an independent one:
    ''' reassigning sGroupChannelList on the copy leaves the original's list untouched. Changing one
    ''' list string in a copy calls for changing the other to keep their positions aligned.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class

''' <summary>
''' Holds the same kinds of channel settings as cls_ListMeasurementChannelInfo under different field
''' names, plus a color field. It has no Clone.
''' </summary>
Public Class cls_ListChannelInfo
    Public iChannelNo As Integer
    Public iChannelType As Integer
    Public iChannelDataType As Integer
    Public iChannelDecPoint As Integer
    Public iChannelColor As Integer
    Public dChannelMin As Double
    Public dChannelMax As Double
    Public iChannellinScl As Integer
    Public iChannellogMin As Integer
    Public iChannellogMax As Integer
    Public iChannelyAxis As Integer
    Public sChannelName As String
    Public sChannelTag As String
    Public sChannelTagComment As String
    Public sChannelUnit As String
End Class

''' <summary>
''' The status is kept twice, as a number in lSignStatus and as text in sSignStatus. The time is
''' kept as date and time strings plus second and millisecond numbers.
''' </summary>
Public Class cls_ListSign
    Public SignNo As Integer
    Public lSignStatus As Integer
    Public sSignStatus As String
    Public sSignComment As String
    Public sSignUser As String
    Public sSignDate As String
    Public sSignTime As String
    Public sSignTimeWithMsec As String
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
End Class

''' <summary>
''' A record of a recorder's operation log: lLogFactor tells how the operation was given (key,
''' remote, communication, ...), sLogDetail what it was.
''' </summary>
Public Class cls_ListLog
    ''' <summary>
    ''' Time is held as in cls_ListSign: date and time strings plus lTimeInSec and lTimeInMSec.
    ''' </summary>
    Public LogNo As Integer
    Public lLogFactor As Integer
    Public sLogUser As String
    Public sLogDetail As String
    Public sLogDate As String
    Public sLogTime As String
    Public sLogTimeWithMsec As String
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
End Class

''' <summary>
''' One point of a channel's calibration correction: the value measured (input) and the value
''' shown instead (output), in the channel's unit; iCalibMode is the recorder's correction mode.
''' </summary>
Public Class cls_ListCC1Data
    ''' <summary>
    ''' Channel number and name are stored on every point. A channel with three points therefore
    ''' yields three instances with the same iChannelNo, told apart by iCalibPointNo.
    ''' </summary>
    Public iChannelNo As Integer
    Public sChannelName As String
    Public iCalibMode As Integer
    Public iCalibPointNo As Integer
    Public dInputValue As Double
    Public dOutputValue As Double
End Class
