Imports System.Windows.Forms
Imports norviza

''' <summary>
''' Usage: NorvizaExample.exe file [channel index]. Prints what cls_data.cfkt_ReadFileInfo returns
''' for the file, then the values and times cls_data.cfkt_GetMeasDataEx returns for the channel
''' (index in the file, default 0).
''' </summary>
Module Program
    ''' <summary>
    ''' Takes a recorder file and an optional channel index from the command line. It prints the
    ''' first two columns of each row of the file-info array as "name: value", then reads the
    ''' channel and prints one time and value per line, iCount lines in all. A Nothing info array
    ''' only prints a note and the channel is still read. The exit code is 1 without arguments, 2
    ''' when cfkt_GetMeasDataEx returns non-zero, and 0 otherwise.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: NorvizaExample.exe file [channel index]")
            Return 1
        End If
        Dim sFileName As String = args(0)
        Dim sChannel As String = If(args.Length > 1, args(1), "0")
        Dim clsData As New cls_data

        Dim arInfo As Array = clsData.cfkt_ReadFileInfo(sFileName, New ListBox)
        If arInfo Is Nothing Then
            Console.WriteLine("No file info.")
        Else
            For i As Integer = 0 To arInfo.GetLength(0) - 1
                Console.WriteLine(arInfo.GetValue(i, 0) & ": " & arInfo.GetValue(i, 1))
            Next
        End If

        Dim iCount As Integer = 0
        Dim dValues() As Double = Nothing
        Dim dtTimes() As DateTime = Nothing
        Dim iResult As Integer = clsData.cfkt_GetMeasDataEx(sFileName, iCount, sChannel, dValues, dtTimes)
        If iResult <> 0 Then
            Console.WriteLine("Error: " & sChannel)
            Return 2
        End If
        Console.WriteLine("Channel " & sChannel & ": " & iCount & " values")
        For i As Integer = 0 To iCount - 1
            Console.WriteLine(dtTimes(i).ToString("yyyy-MM-dd HH:mm:ss") & vbTab & dValues(i))
        Next
        Return 0
    End Function
End Module
