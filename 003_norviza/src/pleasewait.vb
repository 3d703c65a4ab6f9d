Imports System.Threading
''' <summary>
''' Shows the given form on its own thread. Dispose closes it, which ends that thread's message
''' loop. Dispose and WriteStatus wait until that thread has shown the form.
''' </summary>
Public Class PleaseWait
    Implements IDisposable

    Private waitSplash As Form
    Private waitLocation As Point
    Private waitShown As New ManualResetEvent(False)


    Public Sub New(theWaitingForm As Form, Optional x As Integer = 0, Optional y As Integer = 0)
        Me.waitSplash = theWaitingForm
        waitLocation = New Point(x, y)
        AddHandler waitSplash.Shown, Sub() waitShown.Set()
        ' Thread that will run the form.
        Dim waitSplashThread As New Thread(AddressOf workerThread)

        ' Mark the thread as a background thread.
        With waitSplashThread
            .IsBackground = True
            ' Windows Forms needs a single-threaded apartment to run the form.
            .SetApartmentState(ApartmentState.STA)
            .Start()
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form belongs to the splash thread, so Close is marshalled there, unless the user has
        ' closed it already.
        waitShown.WaitOne()
        If Not waitSplash.IsDisposed Then waitSplash.Invoke(New MethodInvoker(AddressOf stopThread))
    End Sub

    Private Sub stopThread()
        waitSplash.Close()
    End Sub

    Public Sub WriteStatus(sText As String)
        waitShown.WaitOne()
        If Not waitSplash.IsDisposed Then waitSplash.Invoke(New MethodInvoker(Sub() waitSplash.Text = sText))
    End Sub

    Private Sub workerThread()
        With waitSplash
            ' (0,0) means centre screen, so the form cannot be placed exactly at the origin.
            If waitLocation = New Point(0, 0) Then
                .StartPosition = FormStartPosition.CenterScreen
            Else
                .StartPosition = FormStartPosition.Manual
                .Location = waitLocation
            End If
            .TopMost = True
        End With
        Application.Run(waitSplash)
    End Sub
End Class
