' Shows a small progress window on a BackgroundWorker thread, so it keeps painting while the
' calling thread is busy. PgStart records the options and the owner form, starts the worker and
' waits until the window exists. bw_DoWork builds, places and sizes the window, then holds it open
' with ShowDialog. ProgressInfo and ProgressPercent pass label and bar updates onto the window's
' thread through Invoke. PgStop closes the window the same way, which lets ShowDialog return and
' the worker finish.
Imports System.ComponentModel
Imports System.Threading

Public Class ProgresInfoBar
    Delegate Sub DelegateSetLog(opis As String)
    Delegate Sub DelegateSetProcent(prc As Integer)
    Delegate Sub DelegateClose()
    Dim WithEvents LbgwLogResult As BackgroundWorker
    ''' <summary>
    ''' True from PgStart until the window has closed; the update calls and PgStop do nothing while
    ''' it is False.
    ''' </summary>
    Dim LbgwLogResult_work As Boolean = False
    Private Lffm As ProgresInfoBar_fm = Nothing
    Private LPGVisible As Boolean = False
    Private LTXVisible As Boolean = False
    Private LTXInfo As String = ""
    Private LPrc As Integer = 0
    Private LForm As Form = Nothing
    Private LFormTopMost As Boolean
    Public ReadOnly Property ProgressWork As Boolean
        Get
            Return LbgwLogResult_work
        End Get
    End Property
    Public Sub PgStart(ProgressBarVisible As Boolean, TextInfoVisible As Boolean, MeForm As Form, Optional TextInfo As String = "")
        LPGVisible = ProgressBarVisible
        LTXVisible = TextInfoVisible
        LTXInfo = TextInfo
        LForm = MeForm
        ' Saved so that PgStop can restore the owner's TopMost after raising it briefly.
        LFormTopMost = MeForm.TopMost
        LPrc = 0
        LbgwLogResult = New BackgroundWorker
        LbgwLogResult.WorkerSupportsCancellation = True
        LbgwLogResult_work = True
        LbgwLogResult.RunWorkerAsync()
        Application.DoEvents()
        ' Blocks the caller, polling every 500 ms, until DoWork has created the form and its window,
        ' so ProgressInfo and PgStop can Invoke on it.
        While Lffm Is Nothing OrElse Not Lffm.IsHandleCreated
            Thread.Sleep(500)
        End While
    End Sub
    Private Sub bw_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles LbgwLogResult.DoWork
        LbgwLogResult_work = True
        Lffm = New ProgresInfoBar_fm
        Lffm.InitializeComponent()
        ' When the owner is narrower or shorter than the bar, the bar is centered in the screen
        ' working area that holds the owner's location; otherwise it is centered over the owner.
        ' For example, an owner at X=100 with width 800 and a bar of width 400 gives
        ' X=100+(800-400)/2=300.
        If LForm.Width < Lffm.Width Or LForm.Height < Lffm.Height Then
            Dim Raster As Rectangle = Screen.GetWorkingArea(LForm.Location)
            Lffm.StartPoint = New Point(Raster.X + (Raster.Width - Lffm.Width) / 2, Raster.Y + (Raster.Height - Lffm.Height) / 2) 'ustawienie na ekranie
        Else
            Lffm.StartPoint = New Point(LForm.Location.X + (LForm.Width - Lffm.Width) / 2, LForm.Location.Y + (LForm.Height - Lffm.Height) / 2) 'rodzic_location.x + (rodzic_width - child_width) / 2,
        End If
        Lffm.pg_info.Visible = LPGVisible
        Lffm.pg_info.Value = 0
        Lffm.lb_info.Text = LTXInfo
        ' Called directly rather than through Invoke, since the form was created on this same
        ' thread.
        If Not String.IsNullOrEmpty(LTXInfo) Then SetLog_TS(LTXInfo)
        Lffm.lb_info.Visible = LTXVisible
        ' With only the bar shown, the height is cut to the bar's bottom edge. With only the text
        ' shown, the label moves up to the bar's row and the height is cut to the label's bottom
        ' edge.
        If LPGVisible = True AndAlso LTXVisible = False Then
            Lffm.Size = New Size(Lffm.Width, Lffm.pg_info.Height + Lffm.pg_info.Location.Y)
        End If
        If LPGVisible = False AndAlso LTXVisible = True Then
            Lffm.lb_info.Location = New Point(Lffm.lb_info.Location.X, Lffm.pg_info.Location.Y)
            Lffm.Size = New Size(Lffm.Width, Lffm.lb_info.Height + Lffm.lb_info.Location.Y)
        End If
        Lffm.TopMost = True
        ' Blocks this worker thread until SetClose_TS closes the form.
        Lffm.ShowDialog()
        Lffm.Close()
        Lffm.Dispose()
        Lffm = Nothing
        LbgwLogResult_work = False
        LbgwLogResult.CancelAsync()
    End Sub
    ''' <summary>
    ''' Disposes the form if it still exists when the worker ends, and clears the flag in every
    ''' case.
    ''' </summary>
    Private Sub bw_Complete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles LbgwLogResult.RunWorkerCompleted
        If Lffm IsNot Nothing Then
            Lffm.Close()
            Lffm.Dispose()
            Lffm = Nothing
        End If
        LbgwLogResult_work = False
    End Sub
    Public Sub ProgressInfo(opis As String)
        If LbgwLogResult_work Then
            Try
                Dim Delg As New DelegateSetLog(AddressOf Me.SetLog_TS)
                ' Invoke runs SetLog_TS on the window's thread and waits for it; any exception
                ' from the call is dropped, so it never reaches the caller.
                If Lffm IsNot Nothing Then Lffm.Invoke(Delg, New Object() {opis})
            Catch ex As Exception
            End Try
        End If
    End Sub
    Public Sub ProgressPercent(prc As Integer)
        ' A value equal to the last one is skipped. PgStart resets LPrc to the new bar's 0.
        If LbgwLogResult_work AndAlso prc <> LPrc Then
            Try
                LPrc = prc
                Dim Delg As New DelegateSetProcent(AddressOf Me.SetProcent_TS)
                If Lffm IsNot Nothing Then Lffm.Invoke(Delg, New Object() {prc})
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs on the window's thread; Close ends the modal loop, so ShowDialog in bw_DoWork returns.
    ''' </summary>
    Private Sub SetClose_TS()
        Lffm.TopMost = False
        Lffm.Refresh()
        Application.DoEvents()
        Lffm.Close()
    End Sub
    Private Sub SetProcent_TS(prc As Integer)
        ' Clamps the value to 0..100, so 150 shows as 100 and -5 shows as 0.
        Lffm.pg_info.Value = If(prc >= 100, 100, If(prc <= 0, 0, prc))
        Lffm.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub SetLog_TS(opis As String)
        Lffm.lb_info.Text = opis
        Lffm.Refresh()
        Application.DoEvents()
        ' Centers a narrower label under the bar: a bar at X=10 with width 300 and a label of
        ' width 100 gives X=10+100=110.
        If Lffm.pg_info.Width > Lffm.lb_info.Width Then
            Lffm.lb_info.Location = New Point(Lffm.pg_info.Location.X + Int((Lffm.pg_info.Width - Lffm.lb_info.Width) / 2), Lffm.lb_info.Location.Y)
        End If
    End Sub
    ''' <summary>
    ''' Invoke waits until the window has closed. The owner is then raised with a brief TopMost,
    ''' which is set back to the value saved in PgStart.
    ''' </summary>
    Public Sub PgStop()
        If LbgwLogResult_work Then
            Dim Delg As New DelegateClose(AddressOf Me.SetClose_TS)
            If Lffm IsNot Nothing Then Lffm.Invoke(Delg)
            LForm.BringToFront()
            LForm.TopMost = True
            Application.DoEvents()
            LForm.TopMost = LFormTopMost
        End If
    End Sub
End Class
