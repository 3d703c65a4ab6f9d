''' <summary>
''' Alarm record in which the start and end are each kept both as display strings and as numeric
''' second and millisecond counts. Nothing here keeps the two forms in step.
''' </summary>
Public Class cls_ListAlarmValues
    Implements System.ICloneable
    Public alarmNo As Integer
    Public lAlarmChannelNo As Integer
    Public sAlarmChannelName As String
    Public lAlarmStartNo As Integer
    Public sAlarmStartDate As String
    Public sAlarmStartTime As String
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
    ''' Every field is copied one by one, so a field added to the class must also be added here or
    ''' copies will silently lose its value. The copy is fully independent: all fields are numbers
    ''' or strings, and assigning a new string to one copy replaces only that copy's reference.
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
        ' These two fields are declared apart from the others but still have to be copied.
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
    ''' Like the alarm Clone, each field must be listed here by hand. Callers get an Object back and
    ''' must cast it to cls_ListBatchData.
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
