' Reads measurement data files of several formats through one object, choosing the format module
' by file extension or by a device-type check, and adds a few searches over lists of measurement
' records. Most format methods pass their arguments unchanged to module functions.
' cfkt_GetMeasDataEx is the exception: it loads every record of a file once, keeps them in two
' public fields keyed by file name, and then cuts out one channel per call. The shared search
' functions expect records in ascending lTimeInSec order and return a single value or record from
' a time window or a run of values. The waiting form, time-zone queries and log settings are
' passed through to frm_waiting, PleaseWait, clstimezone and clsLog.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Windows.Forms

''' <summary>
''' Instance state is limited to the waiting-form pair and the measurement cache fields. Everything
''' else is either Shared or forwards to other code. Two cls_data instances therefore keep separate
''' caches and waiting forms, while calling the same format functions.
''' </summary>
Public Class cls_data
    ''' <summary>
    ''' Each cls_data instance has one waiting form, and every cPleaseWait call wraps it; once a
    ''' close has disposed it, cPleaseWait makes a fresh one.
    ''' </summary>
    Private frmWait As New frm_waiting
    ''' <summary>
    ''' Assigned only in cPleaseWait. cPleaseWaitClose and cPleaseWaitStatus use it without a
    ''' Nothing check, so on a new instance they throw a NullReferenceException until cPleaseWait
    ''' has run once.
    ''' </summary>
    Private plsWait As PleaseWait
    ''' <summary>
    ''' Cache key for both cfkt_GetMeasDataEx overloads, compared with a plain string &lt;&gt; test.
    ''' A different spelling of the same path, such as a relative one, counts as another file and is
    ''' loaded again. The field starts empty, and together with the empty list that forces a load on
    ''' the first call.
    ''' </summary>
    Public gl_sFileName_GetMeasDataExSpeicher As String = "" ' mit GetMeasDataEx gelesen !
    ''' <summary>
    ''' Holds the records of every channel of the cached file, as returned by the format reader.
    ''' cfkt_GetMeasDataEx first clears the current list and then replaces the reference with the
    ''' reader's result. A caller that kept a reference to the old list therefore sees it emptied.
    ''' Because the field is Public, outside code can also clear it, and the next cfkt_GetMeasDataEx
    ''' call then reloads the file.
    ''' </summary>
    Public gl_ListMeasurementValueFile_GetMeasDataExSpeicher As New List(Of cls_ListMeasurementValues) ' mit GetMeasDataEx gelesen !
#Region "New, Init"
    Public Sub New()
        Call sub_init()
    End Sub
    ''' <summary>
    ''' Runs sub_init again, the same step the constructor takes. This lets a caller repeat that
    ''' setup on an existing instance instead of creating a new one.
    ''' </summary>
    Public Sub Init()
        Call sub_init()
    End Sub
    ''' <summary>
    ''' Any ICloneable element type is accepted. Each element's Clone result goes into a new list in the
    ''' same order, and how deep the copy goes depends on that Clone. A Nothing list or Nothing
    ''' element throws.
    ''' </summary>
    Public Shared Function CloneMeasurementValues(Of T As ICloneable)(ByVal lst As IEnumerable(Of T)) As IEnumerable(Of T)
        Dim cloneSequence As New List(Of T)
        For Each i As T In lst
            ' CType is a checked conversion of the Object returned by Clone back to T. A Clone
            ' that returns some other type throws InvalidCastException, and the copy built so far
            ' is lost. The result keeps the input's order and length, and an empty input gives an
            ' empty list.
            cloneSequence.Add(CType(i.Clone, T))
        Next
        ' The List is returned typed as IEnumerable(Of T). Because the runtime object is a List(Of
        ' T), callers that need list methods can cast it back.
        Return cloneSequence
    End Function
    ''' <summary>
    ''' Same pattern as CloneMeasurementValues, meant for lists of cls_ListAlarmValues.
    ''' </summary>
    Public Shared Function CloneAlarmValues(Of T As ICloneable)(ByVal lst As IEnumerable(Of T)) As IEnumerable(Of T)
        Dim cloneSequence As New List(Of T)
        For Each i As T In lst
            ' T is only constrained to ICloneable, so nothing ties this function to alarm values.
            ' It behaves exactly like the measurement variant for any element type, and the same
            ' holds for the batch and group variants below.
            cloneSequence.Add(CType(i.Clone, T))
        Next
        Return cloneSequence
    End Function
    ''' <summary>
    ''' Same pattern as CloneMeasurementValues, meant for lists of cls_ListBatchData.
    ''' </summary>
    Public Shared Function CloneBatchData(Of T As ICloneable)(ByVal lst As IEnumerable(Of T)) As IEnumerable(Of T)
        Dim cloneSequence As New List(Of T)
        For Each i As T In lst
            cloneSequence.Add(CType(i.Clone, T))
        Next
        Return cloneSequence
    End Function
    ''' <summary>
    ''' Same pattern as CloneMeasurementValues, meant for lists of cls_ListGroups.
    ''' </summary>
    Public Shared Function CloneGroups(Of T As ICloneable)(ByVal lst As IEnumerable(Of T)) As IEnumerable(Of T)
        Dim cloneSequence As New List(Of T)
        For Each i As T In lst
            cloneSequence.Add(CType(i.Clone, T))
        Next
        Return cloneSequence
    End Function
    ''' <summary>
    ''' Makes a deep copy by writing the whole list to an XML string with XmlSerializer and reading
    ''' it back, so the copy shares no element objects with oldList. Only what XmlSerializer handles
    ''' survives: public read-write properties and public fields, in types with a public
    ''' parameterless constructor. Private state and members marked XmlIgnore come back with default
    ''' values. A T the serializer cannot map throws when x is constructed.
    ''' </summary>
    Function CopyList(Of T)(oldList As List(Of T)) As List(Of T)
        Dim sXml As String = ""
        Dim sws As New StringWriter()
        ' One serializer both writes and reads, so the root element and type mapping of the two
        ' steps agree. A new serializer is built on every call.
        Dim x As New XmlSerializer(GetType(List(Of T)))
        x.Serialize(sws, oldList)
        sXml = sws.ToString()

        Dim sr As New StringReader(sXml)
        ' Deserialize returns Object. The implicit narrowing to List(Of T) compiles only with
        ' Option Strict off. It succeeds at run time because the XML was written from a List(Of T)
        ' by the same serializer.
        Dim l As List(Of T) = x.Deserialize(sr)
        sr.Close()
        Return l
    End Function
#End Region

    ''' <summary>
    ''' Returns the largest ValueMin among records from the start of lst up to StartZeitInSec +
    ''' ZeitSpanneInSec, and hands back the record holding it through
    ''' dy_MeasurementValuesReturnItem. Unlike MaxWertAbZeitpunktInSec there is no lower bound, so
    ''' records before StartZeitInSec take part. Example: start 10, span 5, records at 0, 5, 12 and
    ''' 16 s with values 3, 7, 4 and 9. The limit is 15, the candidates are 0, 5 and 12 s, and the
    ''' result is 7 from the 5 s record; the 16 s record ends the loop.
    ''' </summary>
    Public Shared Function OverShootWertBisEndeStabilisierungsPeriodeInSec(lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        Dim dValue As Double = 0
        Dim bFirstTime As Boolean = True
        Dim dy_MeasurementValue As New cls_ListMeasurementValues

        For Each l As cls_ListMeasurementValues In lst
            If l.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                ' bFirstTime makes the first in-window record the starting maximum even when its
                ' value is negative. Without it, a window holding only negative values would
                ' return the initial 0 and no record.
                If l.ValueMin > dValue OrElse bFirstTime Then
                    dValue = l.ValueMin
                    dy_MeasurementValue = l
                    bFirstTime = False
                End If
            End If
            ' The early exit relies on lst being sorted by ascending lTimeInSec. In an unsorted
            ' list, in-window records that come after a later record are never examined.
            If l.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then
                Exit For
            End If
        Next
        ' With no record in the window, the method returns 0 and a fresh, empty
        ' cls_ListMeasurementValues. A caller can tell this apart from a real value of 0 only
        ' because the returned item is not one of the records in lst.
        dy_MeasurementValuesReturnItem = dy_MeasurementValue
        Return dValue
    End Function
    ''' <summary>
    ''' The window is closed at both ends: [StartZeitInSec, StartZeitInSec + ZeitSpanneInSec].
    ''' Example: start 10, span 5, records at 8, 10, 13, 15 and 16 s with values 9, 2, 6, 5 and 1.
    ''' The 8 s record is too early despite its 9; the candidates 10, 13 and 15 s give 6 at 13 s;
    ''' the 16 s record stops the loop. Empty-window and ordering behaviour match
    ''' OverShootWertBisEndeStabilisierungsPeriodeInSec.
    ''' </summary>
    Public Shared Function MaxWertAbZeitpunktInSec(lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        'Eine bestimmte Zeitspann nach Startzeit. Daraus wird das Maximum ermittelt
        Dim dValue As Double = 0
        Dim bFirstTime As Boolean = True
        Dim dy_MeasurementValue As New cls_ListMeasurementValues

        For Each l As cls_ListMeasurementValues In lst
            ' The non-short-circuit And evaluates both comparisons. Both are side-effect-free, so
            ' the outcome equals that of AndAlso.
            If l.lTimeInSec >= StartZeitInSec And l.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                If l.ValueMin > dValue OrElse bFirstTime Then
                    dValue = l.ValueMin
                    dy_MeasurementValue = l
                    bFirstTime = False
                End If
            End If
            If l.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then
                Exit For
            End If
        Next
        dy_MeasurementValuesReturnItem = dy_MeasurementValue
        Return dValue
    End Function
    ''' <summary>
    ''' Mirrors MaxWertAbZeitpunktInSec but keeps the smallest ValueMin in the same closed window.
    ''' Example: window values 4, 3 and 5 take 4 from the first record, then 3; 5 is not smaller, so
    ''' 3 and its record are returned. The empty-window result is again 0 with a fresh record.
    ''' </summary>
    Public Shared Function MinWertAbZeitpunktInSec(lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        'Eine bestimmte Zeitspann nach Startzeit. Daraus wird das Minimum ermittelt
        Dim dValue As Double = 0
        Dim bFirstTime As Boolean = True
        Dim dy_MeasurementValue As New cls_ListMeasurementValues

        For Each l As cls_ListMeasurementValues In lst
            If l.lTimeInSec >= StartZeitInSec And l.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                ' dValue starts at 0, so bFirstTime is what lets a first positive value become the
                ' minimum. Without it, any all-positive window would return 0 with an empty
                ' record.
                If l.ValueMin < dValue OrElse bFirstTime Then
                    dValue = l.ValueMin
                    dy_MeasurementValue = l
                    bFirstTime = False
                End If
            End If
            If l.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then
                Exit For
            End If
        Next
        dy_MeasurementValuesReturnItem = dy_MeasurementValue
        Return dValue
    End Function
    ''' <summary>
    ''' Scans the whole list, with no early exit, for records at or after ZeitInSec whose ValueMin
    ''' is strictly below MinWert or strictly above MaxWert, and keeps the earliest of them. The
    ''' candidate starts as the last record, so a list with no such record returns its last element,
    ''' and an empty list throws ArgumentOutOfRangeException. Example: ZeitInSec 5, range 0 to 10,
    ''' records (3 s, -1), (5 s, 4), (6 s, 12), (7 s, 15), (9 s, 5). The 3 s record is too early.
    ''' The 6 s record is outside and not later than 9 s, so it wins; 7 s is later than 6 s.
    ''' </summary>
    Public Shared Function ErsterWertAusserhalbBereichAbZeitpunktInSec(lst As List(Of cls_ListMeasurementValues), ByRef ZeitInSec As Integer, ByRef MinWert As Integer, ByRef MaxWert As Integer) As cls_ListMeasurementValues
        'Der erste Wert der sich ausserhalb der Bereichsgrenzen befindet wird zurückgegeben
        Dim dy_MeasurementValue As New cls_ListMeasurementValues
        'Init, immer den letzten Wert zurückgeben
        dy_MeasurementValue = lst(lst.Count - 1)
        For Each l As cls_ListMeasurementValues In lst
            ' Only a lower time bound applies, so every record from ZeitInSec to the end of the
            ' list is checked.
            If l.lTimeInSec >= ZeitInSec Then
                'Genaue Zeit liegt innerhalb der gewünschten Datenmenge
                If (l.ValueMin < MinWert OrElse l.ValueMin > MaxWert) And l.lTimeInSec <= dy_MeasurementValue.lTimeInSec Then
                    dy_MeasurementValue = l
                End If
            End If
        Next

        Return dy_MeasurementValue
    End Function
    ''' <summary>
    ''' Looks for the first unbroken run of records whose ValueMin lies strictly between MinWert and
    ''' MaxWert and changes by at most Toleranz from the previous record. Once
    ''' iAnzahlMinimumWerteImToleranzbereich such steps are counted, it returns the record just
    ''' before the run's first step; otherwise it returns Nothing. lst(0) is read up front, so an
    ''' empty list throws. The first record is compared against a dLastValue of 0, so it qualifies
    ''' only if its own value is within Toleranz of 0.
    ''' </summary>
    Public Shared Function ErsterWertImStabilisierungsBereichInSec(lst As List(Of cls_ListMeasurementValues), ByRef ZeitInSec As Integer, ByRef MinWert As Integer, ByRef MaxWert As Integer, ByVal Toleranz As Double, ByVal iAnzahlMinimumWerteImToleranzbereich As Integer) As cls_ListMeasurementValues
        'Der erste Wert ist die letzte halbe Sekunde konstant, die Anzahl der Werte auf die der Wert konstant ist, wird angegeben
        'Siehe auch CX: DU30C Bewegungsverhalten halbe sek konstant
        Dim dValue As Double = 0 ' Wert, welchen geprüft wird
        Dim dLastValue As Double = 0 ' Wert, welcher vorher geprüft wurde
        Dim iCOunter As Integer = 0
        Dim dy_TempMeasurementValue As New cls_ListMeasurementValues
        dy_TempMeasurementValue = lst(0)
        Dim dy_MeasurementValueBegin As New cls_ListMeasurementValues 'letzte Messwert, bei welchem dy_MeasurementValue als erstes als Wert im Stabilisierungsbereich identifiziert wurde
        dy_MeasurementValueBegin = lst(0)
        ' Example: MinWert 0, MaxWert 100, Toleranz 1, required count 2, values A 50, B 50.5, C
        ' 51, D 51.2. A fails because |50 - 0| > 1. B starts a run and selects A. C raises the
        ' count to 2. D finds the count already at 2 and exits, so A is returned. A list ending
        ' after C also returns A, because the final check only needs the count to reach 2.
        For Each l As cls_ListMeasurementValues In lst
            dValue = l.ValueMin
            ' Both range limits are exclusive, so a value equal to MinWert or MaxWert breaks the
            ' run. AndAlso skips the tolerance test once a range test fails.
            If dValue > MinWert AndAlso dValue < MaxWert AndAlso Math.Abs(dValue - dLastValue) <= Toleranz Then
                'Wert liegt im Bereich und in der vorgegebenen Toleranz
                If iCOunter = 0 Then
                    ' dy_MeasurementValueBegin still holds the previous record here, so the run is
                    ' reported from the record before its first in-tolerance step. When the very
                    ' first record qualifies, this is lst(0) itself.
                    dy_TempMeasurementValue = dy_MeasurementValueBegin
                End If
                ' With a required count of 0, the first qualifying record exits at once and its
                ' predecessor is returned.
                If iCOunter < iAnzahlMinimumWerteImToleranzbereich Then
                    iCOunter = iCOunter + 1
                Else
                    Exit For
                End If
            Else
                iCOunter = 0
                ' A failing record resets the count and also drops the candidate, so only an
                ' unbroken run can be reported.
                dy_TempMeasurementValue = Nothing
            End If
            ' These two updates run for every record, pass or fail, so the tolerance always
            ' compares direct neighbours in list order.
            dLastValue = l.ValueMin
            dy_MeasurementValueBegin = l


        Next
        ' Reached with a short count only when the loop ran out without Exit For. A run shorter
        ' than the required count, including one cut off by the end of the list, yields Nothing.
        If iCOunter < iAnzahlMinimumWerteImToleranzbereich Then
            dy_TempMeasurementValue = Nothing
        End If
        Return dy_TempMeasurementValue
    End Function


    ''' <summary>
    ''' Reuses this instance's waiting form while it is alive and wraps it in a new PleaseWait. Any
    ''' previous PleaseWait is simply replaced, so only the most recent one can be reached by
    ''' cPleaseWaitClose and cPleaseWaitStatus.
    ''' </summary>
    Public Sub cPleaseWait()
        ' The IsDisposed check keeps PleaseWait from receiving a form that an earlier close has
        ' already disposed, because a disposed form cannot be shown again.
        If frmWait.IsDisposed Then frmWait = New frm_waiting
        plsWait = New PleaseWait(frmWait, 0, 0)
    End Sub
    Public Sub cPleaseWaitClose()
        ' Disposes the PleaseWait created last. plsWait keeps pointing at it, so a second close
        ' without a new cPleaseWait disposes the same object again.
        plsWait.Dispose()
    End Sub
    Public Sub cPleaseWaitStatus(sText As String)
        ' Forwards the text to the current PleaseWait. It belongs between cPleaseWait and
        ' cPleaseWaitClose.
        plsWait.WriteStatus(sText)
    End Sub


    ''' <summary>
    ''' Fills nine ByRef outputs from clstimezone, one getter per output in the order shown, so the
    ''' values are taken at slightly different moments. The Integer result is 0 in every case and
    ''' carries no status.
    ''' </summary>
    Function GetPCTimeZoneDetails(ByRef dtPCCurrentUTC As Date, ByRef iPCCurrentOffset As Integer, ByRef dtPCCurrentTimeZone As System.TimeZone, ByRef bPCIsDaylightSavingTimeActive As Boolean, ByRef sPCCurTimeZoneName As String, ByRef dtDaylightStart As Date, ByRef dtDaylightEnd As Date, ByRef iDaylightDelta As Integer, ByRef bPCDaylightSavingTimeIsSet As Boolean) As Integer
        dtPCCurrentUTC = clstimezone.GetPCCurrentUTC_DateTime
        iPCCurrentOffset = clstimezone.GetPCCurrentUTCOffset
        dtPCCurrentTimeZone = clstimezone.GetPCCurrentTimeZone
        bPCIsDaylightSavingTimeActive = clstimezone.GetPCIsDaylightSavingTimeActive
        sPCCurTimeZoneName = clstimezone.GetPCCurrentTimeZoneName
        dtDaylightStart = clstimezone.GetPCDaylightStart_DateTime
        dtDaylightEnd = clstimezone.GetPCDaylightEnd_DateTime
        iDaylightDelta = clstimezone.GetPCDaylightDelta
        bPCDaylightSavingTimeIsSet = clstimezone.GetPCDaylightSavingTimeIsSet
        Return 0
    End Function
    ''' <summary>
    ''' Keeps nothing in cls_data: both accessors go straight to clsLog, so the value lives there
    ''' and is read back from there.
    ''' </summary>
    Public Property PathAllUserApplication() As String
        Get
            PathAllUserApplication = clsLog.PathAllUserApplication
        End Get
        Set(ByVal Value As String)
            clsLog.PathAllUserApplication = Value
        End Set
    End Property
    ''' <summary>
    ''' Pass-through to clsLog.ApplicationName, in the same way as PathAllUserApplication.
    ''' </summary>
    Public Property ApplicationName() As String
        Get
            ApplicationName = clsLog.ApplicationName
        End Get
        Set(ByVal Value As String)
            clsLog.ApplicationName = Value
        End Set
    End Property
    ''' <summary>
    ''' Pass-through to clsLog.EventlogRate. cls_data applies no range check to the value in either
    ''' direction.
    ''' </summary>
    Public Property EventlogRate() As Integer
        Get
            EventlogRate = clsLog.EventlogRate
        End Get
        Set(ByVal Value As Integer)
            clsLog.EventlogRate = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns one channel of a measurement file as a value array plus a parallel array of
    ''' date-time strings. The file is read only when sFileName differs from the cached name or the
    ''' cache is empty; otherwise the cached records of all channels are reused. sChannelIndexName
    ''' carries the channel index in and the channel name out, and iMeasurementCount receives the
    ''' number of records. The result is 0 when no exception occurs, including when the file yields
    ''' no records, and 1 after an exception.
    ''' </summary>
    Public Function cfkt_GetMeasDataEx(ByRef sFileName As String, ByRef iMeasurementCount As Integer, ByRef sChannelIndexName As String, ByRef ReturnArrayYValue() As Double, ByRef ReturnArrayXsTimeValue() As String) As Integer
        'DX DXA, DXP, DL850 
        'sChannelIndexName Übergabe Channel Index, Rückgabe ChannelName des Channels
        'iMeasurementCount RüchgabeAnzahlMessungen
10:     Dim sErrorDescription As New System.Text.StringBuilder
20:     sErrorDescription.Append("cls_data.cfkt_GetMeasDataEx").AppendLine()
30:     sErrorDescription.Append(sFileName).AppendLine()
80:
        ' Any exception in the load or the filtering goes to the Catch. It logs the numeric label
        ' last reached together with the exception, and then reuses the outputs: sChannelIndexName
        ' gets the whole error text, iMeasurementCount that label number, and both arrays become
        ' Nothing. A channel index with no records gives an empty filtered list, so reading
        ' element 0 for the name throws and the call returns 1 this way. A non-numeric
        ' sChannelIndexName leaves the filter at channel 0.
        Try
90:         Dim lHandle As Integer = 0
100:        Dim iValidNum As Integer = 0 'Anzahl Messungen
110:        Dim sDate() As String = Nothing
120:        Dim sTime() As String = Nothing
130:        Dim sTimeEasy() As String = Nothing
140:        Dim sTimeMsec() As String = Nothing
170:        Dim filter As Integer = 0
180:        If gl_sFileName_GetMeasDataExSpeicher <> sFileName Or gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Count = 0 Then
190:            gl_sFileName_GetMeasDataExSpeicher = sFileName
200:            gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Clear()
210:            Dim sFileExtension As String = clsFU.GetFileExtension(sFileName)
220:            Select Case UCase(sFileExtension)
                    ' UCase makes the extension match regardless of letter case. Each reader
                    ' receives lHandle as 0, the file name, dy_messdatearray and the three time
                    ' arrays, Nothing for both channel lists and False for bDemoVersion. Its
                    ' returned list becomes the new cache.
                    Case "DEV", "DDS"
                        'UniDA Main File DDS
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
230:
                    ' This branch goes through cDXADVGetMeasDataEx, which also sends FX1K files
                    ' with these extensions to the FX1K reader.
                    Case "DSE", "DSD", "DAE", "DAD"
                        'UniDA Advanced File DSD
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXADVGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
240:
                    Case "DBD", "DBE"
                        'UniDA Protokoll File DBD 
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXPGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
250:
                    Case "MXD", "MXS", "MXC"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cMXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
260:
                    Case "CEV", "CDS"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cCXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
270:
                    ' GX files are read with the same arguments through cGXGetMeasDataEx, which
                    ' forwards to DLLGXFileAccessFkt.
                    Case "GDS", "GEV", "GSE", "GSD"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cGXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
280:
                    ' Any other extension, including WDF, which cfkt_ReadFileInfo does accept,
                    ' leaves the cache empty while the file name is already stored. The method
                    ' then returns 0 with "0", a count of 0 and Nothing arrays. The next call
                    ' tries the load again, because Count is still 0.
                    Case Else
290:
                End Select
300:
            End If
310:        If gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Count > 0 Then
320:            Dim my_ListMeasurementValueFile As New List(Of cls_ListMeasurementValues)
330:            If IsNumeric(sChannelIndexName) Then
340:                filter = CInt(sChannelIndexName)
350:
                End If
360:            'Jetzt filtern
370:            my_ListMeasurementValueFile = gl_ListMeasurementValueFile_GetMeasDataExSpeicher.FindAll(Function(Item) Item.ChannelIndex = filter)
380:            ReturnArrayYValue = (From Item In my_ListMeasurementValueFile Select Item.ValueMin).ToArray
390:
400:
410:            ReturnArrayXsTimeValue = (From Item In my_ListMeasurementValueFile Select Item.sDateTime).ToArray
420:
430:            sChannelIndexName = my_ListMeasurementValueFile(0).sChannelName
440:            iMeasurementCount = my_ListMeasurementValueFile.Count
450:
            Else
460:            sChannelIndexName = "0"
470:            iMeasurementCount = 0
480:            ReturnArrayYValue = Nothing
490:            ReturnArrayXsTimeValue = Nothing
500:
            End If
510:
        Catch ex As Exception
520:        sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
530:        sErrorDescription.Append(ex.ToString).AppendLine()
540:        clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
550:        sChannelIndexName = sErrorDescription.ToString
560:        iMeasurementCount = Err.Erl
570:        ReturnArrayYValue = Nothing
580:        ReturnArrayXsTimeValue = Nothing
590:        Return 1
        End Try

610:    Return 0 'kein Fehler
    End Function

    ''' <summary>
    ''' Same load, cache and filter steps as the overload above, but the time array holds the
    ''' records' dtDateTime values instead of sDateTime strings. Both overloads share the cache
    ''' fields, so a file loaded by one is reused by the other without being read again. Overload
    ''' resolution chooses this version when the last argument is a DateTime array.
    ''' </summary>
    Public Function cfkt_GetMeasDataEx(ByRef sFileName As String, ByRef iMeasurementCount As Integer, ByRef sChannelIndexName As String, ByRef ReturnArrayYValue() As Double, ByRef ReturnArrayXdtTimeValue() As DateTime) As Integer
        'DX DXA, DXP, DL850 
        'sChannelIndexName Übergabe Channel Index, Rückgabe ChannelName des Channels
        'iMeasurementCount RüchgabeAnzahlMessungen
10:     Dim sErrorDescription As New System.Text.StringBuilder
20:     sErrorDescription.Append("cls_data.cfkt_GetMeasDataEx").AppendLine()
30:     sErrorDescription.Append(sFileName).AppendLine()
80:
        ' Error handling matches the string overload: the text is logged, sChannelIndexName
        ' receives the error text and iMeasurementCount the label number, both arrays are Nothing,
        ' and the result is 1.
        Try
90:         Dim lHandle As Integer = 0
100:        Dim iValidNum As Integer = 0 'Anzahl Messungen
110:        Dim sDate() As String = Nothing
120:        Dim sTime() As String = Nothing
130:        Dim sTimeEasy() As String = Nothing
140:        Dim sTimeMsec() As String = Nothing
170:        Dim filter As Integer = 0
180:        If gl_sFileName_GetMeasDataExSpeicher <> sFileName Or gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Count = 0 Then
190:            gl_sFileName_GetMeasDataExSpeicher = sFileName
200:            gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Clear()
210:            Dim sFileExtension As String = clsFU.GetFileExtension(sFileName)
220:            Select Case UCase(sFileExtension)
                    ' The extension groups and readers are the same as in the string overload. A
                    ' format added there has to be added here too, or the two overloads will load
                    ' different files.
                    Case "DEV", "DDS"
                        'UniDA Main File DDS
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
230:
                    Case "DSE", "DSD", "DAE", "DAD"
                        'UniDA Advanced File DSD
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXADVGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
240:
                    Case "DBD", "DBE"
                        'UniDA Protokoll File DBD 
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cDXPGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
250:
                    Case "MXD", "MXS", "MXC"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cMXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
260:
                    Case "CEV", "CDS"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cCXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
270:
                    Case "GDS", "GEV", "GSE", "GSD"
                        gl_ListMeasurementValueFile_GetMeasDataExSpeicher = cGXGetMeasDataEx(lHandle, sFileName, dy_messdatearray, dy_messtimearray, dy_messtimearrayeasy, dy_messtimearraymsec, Nothing, Nothing, False)
280:
                    ' Unknown extensions behave as in the string overload: the cache stays empty
                    ' and the call returns 0 with no data.
                    Case Else
290:
                End Select
300:
            End If
310:        If gl_ListMeasurementValueFile_GetMeasDataExSpeicher.Count > 0 Then
320:            Dim my_ListMeasurementValueFile As New List(Of cls_ListMeasurementValues)
330:            If IsNumeric(sChannelIndexName) Then
340:                filter = CInt(sChannelIndexName)
350:
                End If
360:            'Jetzt filtern
370:            my_ListMeasurementValueFile = gl_ListMeasurementValueFile_GetMeasDataExSpeicher.FindAll(Function(Item) Item.ChannelIndex = filter)
380:            ReturnArrayYValue = (From Item In my_ListMeasurementValueFile Select Item.ValueMin).ToArray
390:
400:
410:            ReturnArrayXdtTimeValue = (From Item In my_ListMeasurementValueFile Select Item.dtDateTime).ToArray
420:
430:            sChannelIndexName = my_ListMeasurementValueFile(0).sChannelName
440:            iMeasurementCount = my_ListMeasurementValueFile.Count
450:
            Else
460:            sChannelIndexName = "0"
470:            iMeasurementCount = 0
480:            ReturnArrayYValue = Nothing
490:            ReturnArrayXdtTimeValue = Nothing
500:
            End If
510:
        Catch ex As Exception
520:        sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
530:        sErrorDescription.Append(ex.ToString).AppendLine()
540:        clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
550:        sChannelIndexName = sErrorDescription.ToString
560:        iMeasurementCount = Err.Erl
570:        ReturnArrayYValue = Nothing
580:        ReturnArrayXdtTimeValue = Nothing
590:        Return 1
        End Try

610:    Return 0 'kein Fehler
    End Function


    ''' <summary>
    ''' Chooses the info reader by upper-cased extension and returns its Array, passing obj_lstview
    ''' through. It does not touch the measurement cache. Unlike cfkt_GetMeasDataEx, it handles WDF
    ''' through the DL850 reader, and an unknown extension falls back to the DX reader instead of
    ''' doing nothing.
    ''' </summary>
    Public Function cfkt_ReadFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        'Check der Endung des Files und verteilen des Aufrufes nach entsprechenden DLL

        Dim sFileExtension As String = clsFU.GetFileExtension(sFileName)

        Select Case UCase(sFileExtension)
            Case "DEV", "DDS"
                Return DllDXFileAccess.fkt_ReadDXFileInfo(sFileName, obj_lstview)
            Case "DAE", "DAD"
                Return DllDXADVFileAccess.fkt_ReadDXADVFileInfo(sFileName, obj_lstview)
            ' DSE and DSD reach the same DX-advanced info reader as DAE and DAD. This dispatch
            ' calls DllDXADVFileAccess directly, without the FX1K check that
            ' cfkt_ReadDXADVFileInfo applies.
            Case "DSE", "DSD"
                'DX Advanced für UR20
                Return DllDXADVFileAccess.fkt_ReadDXADVFileInfo(sFileName, obj_lstview)
            Case "DBD", "DBE"
                Return DllDXPFileAccess.fkt_ReadDXPFileInfo(sFileName, obj_lstview)
            Case "MXD", "MXS", "MXC"
                Return DllMXFileAccess.fkt_ReadMXFileInfo(sFileName, obj_lstview)
            Case "CEV", "CDS"
                Return DllCXFileAccess.fkt_ReadCXFileInfo(sFileName, obj_lstview)
            Case "WDF"
                Return fkt_ReadDL850FileInfo(sFileName, obj_lstview)
            Case "GEV", "GDS", "GSE", "GSD"
                Return DLLGXFileAccessFkt.fkt_ReadGXFileInfo(sFileName, obj_lstview)
            ' The fallback hands files of any unlisted extension to the DX info reader, so an
            ' unexpected format surfaces as whatever that reader does with it.
            Case Else
                'unbekannter Filetyp
                Return DllDXFileAccess.fkt_ReadDXFileInfo(sFileName, obj_lstview)
        End Select
    End Function
    'DX Advanced Funktionen
    Public Function cDllDXADVOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' Returns the DX-advanced open result and hands the handle back through the ByRef
        ' argument. Pair it with cDllDXADVCloseFile for the same handle.
        Return DllDXADVFileAccess.DllDXADVOpenReadFile(FileName, handle)
    End Function
    Public Sub cDllDXADVCloseFile(ByVal lHandle As Integer)
        Call DllDXADVFileAccess.DllDXADVCloseFile(lHandle)
    End Sub
    ''' <summary>
    ''' Forwards to sub_DXAClearValues. The other formats have their own ClearValues wrappers, and
    ''' none of them is called by the cache logic of this class.
    ''' </summary>
    Public Sub cDXAClearValues()
        Call sub_DXAClearValues()
    End Sub
    ''' <summary>
    ''' Sends the request to FX1KGetInfo when FX1KDeviceTypIfFX1k reports an FX1K file, and to
    ''' DXADVGetInfo otherwise. The check receives handle 0 and literal "", "" and 0 for its ByRef
    ''' outputs, so anything it writes there is discarded. lLogNum and lSignatureNum are passed only
    ''' on the DX-advanced path, so for FX1K files they keep the caller's values.
    ''' </summary>
    Public Sub cDXADVGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "",
                             Optional ByRef lLogNum As Integer = 0, Optional ByRef lSignatureNum As Integer = 0)
10:     Dim sErrorDescription As New System.Text.StringBuilder
20:     sErrorDescription.Append("cls_data.cDXADVGetInfo").AppendLine()
30:     sErrorDescription.Append(sFileName).AppendLine()
40:
        ' Failures are only logged, with the label last reached and the exception. The Sub then
        ' returns normally, so a caller notices an error only through outputs left unchanged or
        ' only partly set.
        Try
50:         If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
                ' FX1K, FX2K
60:             Call FX1KGetInfo(lhandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy)
70:
            Else
80:             Call DXADVGetInfo(lhandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum)
90:
            End If
100:
        Catch ex As Exception
110:        sErrorDescription.Append("Error line: " & Err.Erl).AppendLine()
120:        sErrorDescription.Append(ex.ToString).AppendLine()
130:        clsLog.Eventlog(sErrorDescription, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
140:
        End Try
    End Sub
    ''' <summary>
    ''' Same FX1K routing as cDXADVGetInfo, but without a Try, so exceptions from the device check
    ''' or from either reader reach the caller. The device check runs again on every routed call
    ''' rather than once per file.
    ''' </summary>
    Public Function cDXADVGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetBatchInfo(lhandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchComment1, sBatchComment2, sBatchComment3, sBatchstartAction, sBatchStartUser, sBatchstopAction, sBatchStopUser, sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, sBatchText7, sBatchText8, sBatchCMMTusername1, sBatchCMMTTime1, sBatchCMMTusername2, sBatchCMMTTime2, sBatchCMMTusername3, sBatchCMMTTime3)

        Else
            Return DXADVGetBatchInfo(lhandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchComment1, sBatchComment2, sBatchComment3, sBatchstartAction, sBatchStartUser, sBatchstopAction, sBatchStopUser, sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, sBatchText7, sBatchText8, sBatchCMMTusername1, sBatchCMMTTime1, sBatchCMMTusername2, sBatchCMMTTime2, sBatchCMMTusername3, sBatchCMMTTime3)
        End If
    End Function
    ''' <summary>
    ''' Both readers receive a final 0 that is not exposed to callers of this wrapper.
    ''' </summary>
    Public Sub cDXADVGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Call FX1KGetChDataInfo(lhandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMin, dChannelMax, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax, lChannelDataType, 0)

        Else
            Call DXADVGetChDataInfo(lhandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMin, dChannelMax, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax, lChannelDataType, 0)
        End If
    End Sub
    ''' <summary>
    ''' Routed like the other DX-advanced getters. lhandle is an Integer here, while most
    ''' neighbouring wrappers take a Long.
    ''' </summary>
    Public Function cDXADVGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        'Funktion zur Einbindung weitere Info auf Channel-Element XML Info Daten
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetChDataInfoEx(lhandle, sFileName)

        Else
            Return DXADVGetChDataInfoEx(lhandle, sFileName)
        End If
    End Function
    Public Function cDXADVGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetFileElements(lhandle, sFileName)

        Else
            Return DXADVGetFileElements(lhandle, sFileName)
        End If
    End Function
    Public Sub cDXADVGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Call FX1KGetAlarmInfo(lhandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, sAlarmAction)

        Else
            Call DXADVGetAlarmInfo(lhandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, sAlarmAction)
        End If
    End Sub
    Public Sub cDXADVGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Call FX1KGetEventInfo(lhandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser, sEventActDate, sEventActTime, sEventActDataType)
        Else
            Call DXADVGetEventInfo(lhandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser, sEventActDate, sEventActTime, sEventActDataType)

        End If
    End Sub
    ''' <summary>
    ''' bDemoVersion defaults to True when omitted and is passed ByRef, so the chosen reader can
    ''' change the caller's variable.
    ''' </summary>
    Public Function cDXADVGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetEventInfoEx(lhandle, sFileName, bDemoVersion)
        Else
            Return DXADVGetEventInfoEx(lhandle, sFileName, bDemoVersion)
        End If
    End Function
    ''' <summary>
    ''' Same FX1K routing for the array-based data read. bEventFile defaults to False here, unlike
    ''' the bDemoVersion flags, which default to True.
    ''' </summary>
    Public Sub cDXADVGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Call FX1KGetMeasData(lhandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
        Else
            Call DXADVGetMeasData(lhandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
        End If
    End Sub
    ''' <summary>
    ''' Converts a seconds-plus-milliseconds time into the optional string outputs, so callers pass
    ''' only the outputs they need.
    ''' </summary>
    Public Sub cDisplayTimeDXA(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "")
        Call DisplayTimeDXA(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
    End Sub
    ''' <summary>
    ''' Unlike cfkt_ReadFileInfo, which sends DX-advanced extensions straight to DllDXADVFileAccess,
    ''' this entry point checks for FX1K first.
    ''' </summary>
    Public Function cfkt_ReadDXADVFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array 'Array
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return fkt_ReadFX1KFileInfo(sFileName, obj_lstview)
        Else
            Return fkt_ReadDXADVFileInfo(sFileName, obj_lstview)
        End If
    End Function
    ''' <summary>
    ''' Forwards to fkt_logvalue in the same argument order. dLogMax and dLogMin are Integer and
    ''' lMin and lMax are Double, whatever their prefixes suggest.
    ''' </summary>
    Public Function cfkt_logvalue(ByRef dFileValue As Object, ByRef dLogMax As Integer, ByRef dLogMin As Integer, ByRef lMin As Double, ByRef lMax As Double) As Double
        Return fkt_logvalue(dFileValue, dLogMax, dLogMin, lMin, lMax)
    End Function
    Public Sub cDXADVGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Call FX1KGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)

        Else
            Call DXADVGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
        End If
    End Sub
    ''' <summary>
    ''' For FX1K files the result is False and the three arrays keep whatever the caller passed in.
    ''' </summary>
    Public Function cDXADVGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return False

        Else
            Return DXAdvGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
        End If
    End Function
    ''' <summary>
    ''' Used by both cfkt_GetMeasDataEx overloads for DSE, DSD, DAE and DAD files, so FX1K files
    ''' with those extensions reach FX1KGetMeasDataEx through here.
    ''' </summary>
    Public Function cDXADVGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
        Else
            Return DXADVGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
        End If

    End Function
    Public Function cDXADVGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        If FX1KDeviceTypIfFX1k(0, sFileName, "", "", 0) Then
            Return FX1KGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
        Else
            Return DXADVGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
        End If

    End Function

    ''' <summary>
    ''' This wrapper and the three after it call the DX-advanced functions directly, with no FX1K
    ''' check, unlike the wrappers above.
    ''' </summary>
    Public Function cDXADVExportSettingCommand(lhandle As Long, ByVal sFileName As String, Optional ByRef sExportFilename As String = "") As String
        Return DXADVExportSettingCommand(lhandle, sFileName, sExportFilename)
        'Ergibt Kommandohandle im speicher
    End Function
    ''' <summary>
    ''' CC1 data for DX-advanced files, filtered by the optional include and exclude channel lists.
    ''' GX files have their own cGXGetCC1Data.
    ''' </summary>
    Public Function cDXADVGetCC1Data(lhandle As Long, sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        Return DXADVGetCC1Data(lhandle, sFileName, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    Public Function cDXADVGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Return DXADVGetLogInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Function cDXADVFAGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        Return DXADVGetSignEx(lhandle, sFileName, bDemoVersion)
    End Function

    'FX1K (FX2k, FX3k) Funktionen
    Public Function cDllFX1KOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' The FX1K wrappers below call the FX1K functions directly, so the caller must already
        ' know the file is an FX1K file, for example from cFX1KDeviceTypIfFX1k.
        Return DllFX1KFileAccess.DllFX1KOpenReadFile(FileName, handle)
    End Function
    Public Sub cDllFX1KCloseFile(ByVal lHandle As Integer)
        Call DllFX1KFileAccess.DllFX1KCloseFile(lHandle)
    End Sub
    Public Sub cFX1KClearValues()
        Call DllFX1KFileAccess.sub_FX1KClearValues()
    End Sub
    ''' <summary>
    ''' Friend, so it is visible only inside this assembly. Unlike the checks inside the routed
    ''' wrappers, it passes the caller's variables, so sDeviceType, sFileMessage and lCRCStatus
    ''' return whatever the check writes.
    ''' </summary>
    Friend Function cFX1KDeviceTypIfFX1k(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sDeviceType As String = "", Optional ByRef sFileMessage As String = "", Optional ByRef lCRCStatus As Integer = 0) As Boolean
        Return FX1KDeviceTypIfFX1k(lhandle, sFileName, sDeviceType, sFileMessage, lCRCStatus)
    End Function
    Public Sub cFX1KGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String)
        ' Unlike cDXADVGetInfo, this wrapper offers no easy start or end time outputs. It passes
        ' "" for both, so those values are dropped.
        Call FX1KGetInfo(lhandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, "", "")
    End Sub
    Public Function cFX1KGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        Return FX1KGetBatchInfo(lhandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchComment1, sBatchComment2, sBatchComment3, sBatchstartAction, sBatchStartUser, sBatchstopAction, sBatchStopUser, sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, sBatchText7, sBatchText8, sBatchCMMTusername1, sBatchCMMTTime1, sBatchCMMTusername2, sBatchCMMTTime2, sBatchCMMTusername3, sBatchCMMTTime3)
    End Function
    Public Sub cFX1KGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
        ' The trailing 0 is the same final argument that cDXADVGetChDataInfo passes on its FX1K
        ' path.
        Call FX1KGetChDataInfo(lhandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMin, dChannelMax, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax, lChannelDataType, 0)
    End Sub
    Public Function cFX1KGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return FX1KGetFileElements(lhandle, sFileName)
    End Function
    Public Sub cFX1KGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        Call FX1KGetAlarmInfo(lhandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, sAlarmAction)
    End Sub
    Public Sub cFX1KGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)
        Call FX1KGetEventInfo(lhandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser, sEventActDate, sEventActTime, sEventActDataType)
    End Sub
    Public Function cFX1KGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return FX1KGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cFX1KGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        Call FX1KGetMeasData(lhandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
    End Sub
    Public Function cfkt_ReadFX1KFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadFX1KFileInfo(sFileName, obj_lstview)
    End Function
    Public Sub cFX1KGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Call FX1KGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub
    Public Function cFX1KGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return FX1KGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    Public Function cFX1KGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Return FX1KGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    'CX Funktionen
    Public Function cDllCXopenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' Returns the CX open status and hands back the handle ByRef. Close it with
        ' cDllCXcloseReadFile.
        Return DllCXFileAccess.DllCXopenReadFile(FileName, handle)
    End Function
    Public Sub cDllCXcloseReadFile(ByVal lHandle As Integer)
        Call DllCXFileAccess.DllCXcloseReadFile(lHandle)
    End Sub
    Public Sub cCXClearValues()
        Call DllCXFileAccess.sub_CXClearValues()
    End Sub
    Public Sub cCXGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lCtrlChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lCtrlEventNum As Integer, ByRef lPVEventNum As Integer)
        ' CX info adds control-channel and control or PV event counts that the other formats do
        ' not return. The two trailing "" arguments discard the easy-time outputs.
        Call CXGetInfo(lHandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lCtrlChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lCtrlEventNum, lPVEventNum, "", "")
    End Sub
    Public Function cCXGetBatchInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchLevel1 As String, ByRef sBatchLevel2 As String, ByRef sBatchLevel3 As String, ByRef lBatchCommentCount As Integer) As List(Of cls_ListBatchData)
        ' CX batch info has level fields and a comment count instead of the text and comment
        ' fields of the DX-advanced and GX variants.
        Return CXGetBatchInfo(lHandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchstartAction, sBatchStartUser, sBatchstopAction, sBatchStopUser, sBatchLevel1, sBatchLevel2, sBatchLevel3, lBatchCommentCount)
    End Function
    Public Sub cCXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
        Call CXGetChDataInfo(lhandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMin, dChannelMax, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax, lChannelDataType)
    End Sub
    Public Function cCXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return CXGetFileElements(lhandle, sFileName)
    End Function
    Public Sub cCXGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef sAlarmAckAction As String, ByRef sAlarmAckUserFlag As String)
        ' CX alarms also return end and acknowledge data, which the DX-advanced alarm wrapper does
        ' not expose.
        Call CXGetAlarmInfo(lHandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, sAlarmAction, lAlarmEndNo, sAlarmEndDate, sAlarmEndTime, lAlarmAckNo, sAlarmAckDate, sAlarmAckTime, sAlarmAckAction, sAlarmAckUserFlag)
    End Sub
    Public Function cCXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Return CXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cCXGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef lEventGroupNo As Integer)
        Call CXGetEventInfo(lHandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, sEventStr, sEventUser, lEventGroupNo)
    End Sub
    Public Function cCXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return CXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cCXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        Call CXGetMeasData(lhandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
    End Sub
    Public Sub cDisplayTimeCX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "")
        Call DisplayTimeCX(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
    End Sub
    Public Function cfkt_ReadCXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadCXFileInfo(sFileName, obj_lstview)
    End Function
    Public Sub cCXGetCtrlModeInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal CtrlModeNo As Integer, ByRef lCtrlModeDataNo As Integer, ByRef sCtrlModeDate As String, ByRef sCtrlModeTime As String, ByRef sCtrlModeProgRun As String, ByRef sCtrlModeHold As String, ByRef sCtrlModeWait As String, ByRef sCtrlModeAdv As String, ByRef sCtrlModeProgExsit As String, ByRef lCtrlModeLoopNo As Integer, ByRef sCtrlModeRun As String, ByRef sCtrlModeChangeMode As String, ByRef sCtrlModeStatus As String, ByRef sCtrlModeTag As String, ByRef sCtrModeComment As String, ByRef sCtrlModeRemote As String)
        ' Reads the control-mode record selected by CtrlModeNo into the ByRef outputs, with the
        ' arguments forwarded unchanged.
        Call CXGetCtrlModeInfo(lHandle, sFileName, CtrlModeNo, lCtrlModeDataNo, sCtrlModeDate, sCtrlModeTime, sCtrlModeProgRun, sCtrlModeHold, sCtrlModeWait, sCtrlModeAdv, sCtrlModeProgExsit, lCtrlModeLoopNo, sCtrlModeRun, sCtrlModeChangeMode, sCtrlModeStatus, sCtrlModeTag, sCtrModeComment, sCtrlModeRemote)
    End Sub
    Public Sub cCXGetTPVEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventOnDataNo As Integer, ByRef sEventOnDate As String, ByRef sEventOnTime As String, ByRef lEventOffDataNo As Integer, ByRef sEventOffDate As String, ByRef sEventOffTime As String, ByRef sEventType As String, ByRef lEventLevel As Integer, ByRef lEventLoopNo As Integer, ByRef sEventKind As String)
        Call CXGetTPVEventInfo(lHandle, sFileName, EventNo, lEventOnDataNo, sEventOnDate, sEventOnTime, lEventOffDataNo, sEventOffDate, sEventOffTime, sEventType, lEventLevel, lEventLoopNo, sEventKind)
    End Sub
    Public Sub cCXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Call CXGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub
    Public Function cCXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return CXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function

    'DX Funktionen
    Public Function cDllDXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' DX open goes to DllDXopenReadFile. Several DX getters below take only the file name and
        ' no handle, while group info, the Ex lists and MeasDataEx do take one.
        Return DllDXFileAccess.DllDXopenReadFile(FileName, handle)
    End Function
    Public Sub cDllDXcloseReadFile(ByVal lHandle As Integer)
        Call DllDXFileAccess.DllDXcloseReadFile(lHandle)
    End Sub
    Public Sub cDXClearValues()
        Call DllDXFileAccess.sub_DXClearValues()
    End Sub
    Public Sub cDXGetInfo(ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lBatchFlag As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchCommentUser As String, ByRef sBatchCommentTime As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String)
        ' DX info returns batch fields directly, whereas DX-advanced, CX, DXP and GX expose batch
        ' data through their own GetBatchInfo wrappers. The two trailing "" arguments discard
        ' extra outputs.
        Call DXGetInfo(sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, lBatchFlag, sBatchApplication, sBatchSupervisor, sBatchManager, sBatchName, lBatchNo, sBatchCommentUser, sBatchCommentTime, sBatchComment1, sBatchComment2, sBatchComment3, "", "")
    End Sub
    Public Sub cDXGetChDataInfo(ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)
        Call DXGetChDataInfo(sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMinVal, dChannelMaxVal, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax)
    End Sub
    Public Function cDXGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        'Funktion zur Einbindung weitere Info auf Channel-Element XML Info Daten
        Return DXGetChDataInfoEx(lhandle, sFileName)
    End Function
    Public Function cDXGetFileElements(ByVal sFileName As String) As Array
        Return DXGetFileElements(sFileName)
    End Function
    Public Sub cDXGetMeasData(ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        Call DXGetMeasData(sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, bEventFile)
    End Sub
    Public Function cfkt_ReadDXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDXFileInfo(sFileName, obj_lstview)
    End Function
    Public Sub cDXGetEventInfo(ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        Call DXGetEventInfo(sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser)
    End Sub
    Public Function cDXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return DXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cDXGetAlarmInfo(ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef lAlarmLevel As Integer)
        Call DXGetAlarmInfo(sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, lAlarmEndNo, sAlarmEndDate, sAlarmEndTime, sAlarmType, lAlarmLevel)
    End Sub
    Public Function cDXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Return DXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    ''' <summary>
    ''' A general string helper placed among the DX wrappers. It forwards unchanged, with PassThru
    ''' defaulting to False.
    ''' </summary>
    Public Function cfkt_StrFilter(ByVal [text] As String, ByVal Chars As String, Optional ByVal PassThru As Boolean = False) As String
        Return fkt_StrFilter([text], Chars, PassThru)
    End Function
    Public Function cfkt_TrimNull(ByRef sValue As String) As String
        Return fkt_TrimNull(sValue)
    End Function
    Public Sub cDXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Call DXGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub
    Public Function cDXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return DXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    'DXP Funktionen
    Public Function cDllDXPopenReadFile(ByVal filename As String, ByRef fileType As Integer, ByRef Handle As Integer) As Integer
        ' DXP open hands back fileType as well as the handle, both ByRef.
        Return DllDXPFileAccess.DllDXPopenReadFile(filename, fileType, Handle)
    End Function
    Public Sub cDllDXPcloseReadFile(ByVal lHandle As Integer)
        Call DllDXPFileAccess.DllDXPcloseReadFile(lHandle)
    End Sub
    Public Sub cDXPClearValues()
        Call DllDXPFileAccess.sub_DXPClearValues()
    End Sub
    Public Sub cDXPGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef lOperatinLogNum As Integer)
        ' Like the other GetInfo wrappers, it passes "" for the two trailing outputs that it does
        ' not expose.
        Call DXPGetInfo(lHandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum, "", "")
    End Sub
    Public Function cDXPGetBatchInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String, ByRef lCommentNumbers As Integer) As List(Of cls_ListBatchData)
        Return DXPGetBatchInfo(lHandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchSupervisor, sBatchManager, sBatchComment1, sBatchComment2, sBatchComment3, sBatchCMMTusername1, sBatchCMMTTime1, sBatchCMMTusername2, sBatchCMMTTime2, sBatchCMMTusername3, sBatchCMMTTime3, lCommentNumbers)
    End Function
    Public Sub cDXPGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)
        Call DXPGetChDataInfo(lHandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMinVal, dChannelMaxVal, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax)
    End Sub
    Public Function cDXPGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return DXPGetFileElements(lhandle, sFileName)
    End Function
    Public Sub cDXPGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef lAlarmAckUserFlag As Integer, ByRef sAlarmAckUser As String)
        Call DXPGetAlarmInfo(lHandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, lAlarmEndNo, sAlarmEndDate, sAlarmEndTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, lAlarmAckNo, sAlarmAckDate, sAlarmAckTime, lAlarmAckUserFlag, sAlarmAckUser)
    End Sub
    Public Sub cDXPGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        Call DXPGetEventInfo(lHandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser)
    End Sub
    Public Function cDXPGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return DXPGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cDXPGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        Call DXPGetMeasData(lHandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, bEventFile)
    End Sub
    Public Sub cDisplayTimeDXP(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "")
        Call DisplayTimeDXP(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
    End Sub
    Public Function cfkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDXPFileInfo(sFileName, obj_lstview)
    End Function
    Public Sub cDXPGetOperatingLogInf(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lOpeLogNum As Integer, ByRef sOpeDate() As String, ByRef sOpeTime() As String, ByRef lLogNo() As Integer, ByRef lLogNoSerial() As Integer, ByRef lConfigSerial() As Integer, ByRef lDataNo() As Integer, ByRef sInputType() As String, ByRef sOpeAction() As String, ByRef sOpeActionShort() As String, ByRef sUserName() As String)
        Call DXPGetOperatingLogInf(lHandle, sFileName, lOpeLogNum, sOpeDate, sOpeTime, lLogNo, lLogNoSerial, lConfigSerial, lDataNo, sInputType, sOpeAction, sOpeActionShort, sUserName)
    End Sub
    Public Sub cDXPGetSignData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lSignLevelNo As Integer, ByRef sSignUserName As String, ByRef sSignSts As String, ByRef sSignComment As String, ByRef sDate As String, ByRef sTime As String, ByRef sSignHard As String)
        Call DXPGetSignData(lHandle, sFileName, lSignLevelNo, sSignUserName, sSignSts, sSignComment, sDate, sTime, sSignHard)
    End Sub
    Public Sub cDXPGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Call DXPGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub
    Public Function cDXPGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Return DXPGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
    End Function
    Public Function cDXPGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return DXPGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    'MX Funktionen
    Public Function cDllMXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' MX open hands back the handle ByRef. Close it with cDllMXCloseReadFile.
        Return DllMXFileAccess.DllMXOpenReadFile(FileName, handle)
    End Function
    Public Sub cDllMXCloseReadFile(ByVal lHandle As Integer)
        Call DllMXFileAccess.DllMXCloseReadFile(lHandle)
    End Sub
    Public Sub cMXClearValues()
        Call DllMXFileAccess.sub_MXClearValues()
    End Sub
    Public Sub cMXGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileStatus As String, ByRef sPost As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sValidDataCount As String, ByRef sStartDate As String, ByRef sEndDate As String, ByRef sSampleRate As String, ByRef sStartReason As String, ByRef sStopReason As String, ByRef sCreator As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lUnitNum As Integer, ByRef sStartTimeMsec As String, ByRef sEndTimeMsec As String, Optional ByRef lRefFileNum As Long = 0, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", Optional ByRef sStartTimeInSec As String = "", Optional ByRef sStartTimeInMSec As String = "")
        ' The optional parameters are forwarded as given, and a final 0 is added that callers
        ' cannot set.
        Call MXGetInfo(lHandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, lMeasChannelCount, lValidDataCount, sValidDataCount, sStartDate, sEndDate, sSampleRate, sStartReason, sStopReason, sCreator, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lUnitNum, sStartTimeMsec, sEndTimeMsec, lRefFileNum, sStartTimeEasy, sEndTimeEasy, sStartTimeInSec, sStartTimeInMSec, 0)
    End Sub
    Public Sub cMXGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal lChIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelComment As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef dChannelOriginMin As Double, ByRef dChannelOriginMax As Double, ByRef dChannelRangeMin As Double, ByRef dChannelRangeMax As Double)
        Call MXGetChDataInfo(lHandle, sFileName, lChIndex, iChannelNo, sChannelComment, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMinVal, dChannelMaxVal, dChannelOriginMin, dChannelOriginMax, dChannelRangeMin, dChannelRangeMax)
    End Sub
    Public Function cMXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return MXGetFileElements(lhandle, sFileName)
    End Function
    Public Sub cMXGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef dAlarmOnValue As Double, ByRef dAlarmOffValue As Double)
        Call MXGetAlarmInfo(lHandle, sFileName, alarmNo, lAlarmChannelNo, sAlarmType, sAlarmTypeShort, dAlarmOnValue, dAlarmOffValue)
    End Sub
    Public Sub cMXGetMarkInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal MarkNo As Integer, ByRef lMarkColor As Integer, ByRef sMarkDataType As String, ByRef iMarkGroup As Short, ByRef sMarkMessage As String)
        Call MXGetMarkInfo(lHandle, sFileName, MarkNo, lMarkColor, sMarkDataType, iMarkGroup, sMarkMessage)
    End Sub
    Public Sub cMXGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, Optional ByRef bEventFile As Boolean = False)
        ' MX measurement data has no max array and no linear-scale flags, unlike the DX-advanced,
        ' CX and GX variants.
        Call MXGetMeasData(lHandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, lChannelDataType, sDataAlarmStatus, bEventFile)
    End Sub
    Public Sub cDisplayTimeDX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "")
        ' Calls DisplayTimeMX, so the output follows the MX time formatting whichever file the
        ' times came from.
        Call DisplayTimeMX(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)
    End Sub
    Public Function cfkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadMXFileInfo(sFileName, obj_lstview)
    End Function
    Public Function cfkt_DateTimeToMsec(ByRef sTimeMsec As String, Optional ByRef sDate As String = "") As Integer
        ' sDate is optional and defaults to "". Both arguments go to fkt_DateTimeToMsec ByRef.
        Return fkt_DateTimeToMsec(sTimeMsec, sDate)
    End Function
    Public Sub cMXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
        Call MXGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub
    Public Function cMXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return MXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function

    'DL850 Funktionen
    Public Function cDL850GetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        ' DL850 files are reachable here only for file elements and file info. cfkt_GetMeasDataEx
        ' has no branch for their WDF extension.
        Return DL850GetFileElements(lhandle, sFileName)
    End Function
    Public Function cfkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDL850FileInfo(sFileName, obj_lstview)
    End Function
    ' GX
    Public Function cDllGXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        ' GX open uses DLLGXFileAccess.DllGXFAOpenFile, while the other GX wrappers use
        ' DLLGXFileAccessFkt.
        Return DLLGXFileAccess.DllGXFAOpenFile(FileName, handle)
    End Function
    Public Sub cDllGXCloseFile(ByVal lHandle As Integer)
        Call DLLGXFileAccess.DllGXFACloseFile(lHandle)
    End Sub
    Public Sub cGXClearValues()
        Call DLLGXFileAccessFkt.sub_GXClearValues()
    End Sub
    Public Sub cGXGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", Optional ByRef sEndDate As String = "", Optional ByRef sEndTimeMsec As String = "", Optional ByRef lStartSerial As Integer = 0, Optional ByRef lEndSerial As Integer = 0, Optional ByRef lTimeZone As Integer = 0, Optional ByRef lLogDigit As Integer = 0, Optional ByRef lImageNum As Integer = 0,
                            Optional ByRef lDayLightSettingFlag As Integer = 0, Optional ByRef lLogNum As Integer = 0, Optional ByRef lSignatureNum As Integer = 0, Optional ByRef sProcessType As String = "", Optional ByRef sCalibrationMode As String = "OFF")
        ' Errflag receives whatever GXGetInfo writes to its last argument and is dropped when the
        ' Sub returns, so callers see only the other outputs.
        Dim Errflag As String = "" 'Zur nutzung von Exceptions
        Call DLLGXFileAccessFkt.GXGetInfo(lhandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, sEndDate, sEndTimeMsec, lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum,
                            lDayLightSettingFlag, lLogNum, lSignatureNum, sProcessType, sCalibrationMode, Errflag)
    End Sub
    Public Function cGXGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String, ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String, ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        Return DLLGXFileAccessFkt.GXGetBatchInfo(lhandle, sFileName, lBatchFlag, sBatchName, lBatchNo, sBatchApplication, sBatchComment1, sBatchComment2, sBatchComment3, sBatchstartAction, sBatchStartUser, sBatchstopAction, sBatchStopUser, sBatchText1, sBatchText2, sBatchText3, sBatchText4, sBatchText5, sBatchText6, sBatchText7, sBatchText8, sBatchCMMTusername1, sBatchCMMTTime1, sBatchCMMTusername2, sBatchCMMTTime2, sBatchCMMTusername3, sBatchCMMTTime3)
    End Function
    Public Sub cGXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0, Optional ByRef sChannelTagComment As String = "")
        Call DLLGXFileAccessFkt.GXGetChDataInfo(lhandle, sFileName, chIndex, iChannelNo, sChannelName, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMin, dChannelMax, lChannelyAxis, lChannellinScl, lChannellogMin, lChannellogMax, lChannelDataType, iCC1Set, sChannelTagComment)
    End Sub
    Public Function cGXGetChDataInfoEx(ByVal lhandle As Integer, ByVal sFileName As String) As List(Of cls_ListChannelInfo)
        'Funktion zur Einbindung weitere Info zu Channel-Element XML Info Daten
        Return DLLGXFileAccessFkt.GXGetChDataInfoEx(lhandle, sFileName)
    End Function
    Public Function cGXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return DLLGXFileAccessFkt.GXGetFileElements(lhandle, sFileName)
    End Function
    Public Sub cGXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        Dim iError As Integer = 0
        ' iError is filled by GXGetAlarmInfo and then discarded, in the same way as Errflag in
        ' cGXGetInfo.
        Call DLLGXFileAccessFkt.GXGetAlarmInfo(lhandle, sFileName, alarmNo, lAlarmChannelNo, lAlarmStartNo, sAlarmStartDate, sAlarmStartTime, sAlarmType, sAlarmTypeShort, lAlarmLevel, sAlarmAction, iError)
    End Sub
    Public Sub cGXGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)
        ' The trailing 0 is a fixed final argument that callers of this wrapper cannot set.
        Call DLLGXFileAccessFkt.GXGetEventInfo(lhandle, sFileName, EventNo, lEventScanNo, sEventDate, sEventTime, sEventDataType, lEventMessageNo, lEventUserInfo, sEventStr, sEventUser, sEventActDate, sEventActTime, sEventActDataType, 0)
    End Sub
    Public Function cGXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return DLLGXFileAccessFkt.GXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Sub cGXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
        Call DLLGXFileAccessFkt.GXGetMeasData(lhandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, lChannelDataType, sDataAlarmStatus, lArrayLinearScaleFlag, bEventFile)
    End Sub
    Public Function cfkt_ReadGXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return DLLGXFileAccessFkt.fkt_ReadGXFileInfo(sFileName, obj_lstview)
    End Function
    Public Function cGXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String) As List(Of cls_ListGroups)
        ' Returns the group list and also fills the three ByRef arrays, so callers can use either
        ' form.
        Return DLLGXFileAccessFkt.GXGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Function
    Public Function cGXGetGroupInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)
        Return DLLGXFileAccessFkt.GXGetGroupInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Function cGXGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Return DLLGXFileAccessFkt.GXGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
    End Function
    Public Function cGXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return DLLGXFileAccessFkt.GXGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    Public Function cGXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Return DLLGXFileAccessFkt.GXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Function cGXGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        ' CC1 data for GX files, with the same optional include, exclude and bDemoVersion
        ' arguments as cDXADVGetCC1Data.
        Return DLLGXFileAccessFkt.GXGetCC1Data(lhandle, sFileName, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function
    Public Function cGXGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Return DLLGXFileAccessFkt.GXGetLogInfoEx(lhandle, sFileName, bDemoVersion)
    End Function
    Public Function cGXGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        ' Signature records for GX files. bDemoVersion defaults to True, as in the other Ex
        ' readers.
        Return DLLGXFileAccessFkt.GXGetSignEx(lhandle, sFileName, bDemoVersion)
    End Function

End Class
