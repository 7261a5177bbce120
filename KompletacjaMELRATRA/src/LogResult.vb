Imports System.Threading
Imports System.ComponentModel

''' <summary>
''' Klasa do wyświetlania okienka z wynikiem / informacjami o przebiegach programu
''' </summary>
Public Class LogResult
  Public Delegate Sub DelegateSetProcent(ByVal prc As Integer)
  Public Delegate Sub DelegateToFront()
  Public Delegate Sub DelegateSetLog(ByVal opis As String, ByVal ToFront As Boolean)
  Public Delegate Sub DelegateSetLogRTF(ByVal opis As String, ByVal ToFront As Boolean)
  Public Delegate Sub DelegateSetInfoStatus(ByVal opis As String)
  Public Delegate Sub DelegateSetPrzyciski()
  Public Delegate Sub DelegateClose()

  Private WithEvents LbgwLogResult As BackgroundWorker
  Private LbgwLogResult_work As Boolean = False
  Private Lffm As LogResult_fm = Nothing

  Private LPGVisible As Boolean = False
  Private LLBVisible As Boolean = False
  Private LForm As Form
  Private LFormTopMost As Boolean

  Private LToFront As Boolean = False
  Private LTextInfoVisible As Boolean = False


  ''' <summary>
  ''' informuje czy działa okienko
  ''' </summary>
  Public ReadOnly Property ProgressWork() As Boolean
    Get
      Return LbgwLogResult_work
    End Get
  End Property

  ''' <summary>
  ''' Informuje czy wyszedł z ProgessBar Przerwanie
  ''' </summary>
  Public ReadOnly Property Przerwij() As Boolean
    Get
      ' False whenever no window is open.
      Return Lffm IsNot Nothing AndAlso Lffm.Przerwij
    End Get
  End Property

  ''' <summary>
  ''' Start okienka z opisami, z linkami, z progress barem, z klawiszem przerwij
  ''' </summary>
  Public Sub PgStart(ByVal ProgressBarVisible As Boolean, ByVal TextInfoVisible As Boolean, ByVal MeForm As Form, Optional ByVal LogToFrontAlways As Boolean = False, Optional ByVal StatusInfoVisible As Boolean = False)
    LPGVisible = ProgressBarVisible
    LLBVisible = StatusInfoVisible
    LTextInfoVisible = TextInfoVisible
    If LTextInfoVisible Then
      LForm = MeForm
    End If
    LForm = MeForm
    LFormTopMost = MeForm.TopMost
    LbgwLogResult = New BackgroundWorker With {.WorkerSupportsCancellation = True}
    LbgwLogResult_work = True
    LToFront = LogToFrontAlways
    LbgwLogResult.RunWorkerAsync()
    ' Blocks the caller until the form exists and reports InitOK, so calls made right after
    ' PgStart are not dropped while Lffm is still Nothing.
    While Lffm Is Nothing OrElse Not Lffm.InitOK
      Thread.Sleep(100)
    End While
  End Sub

  ''' <summary>
  ''' worker od DoWork
  ''' </summary>
  Private Sub bw_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles LbgwLogResult.DoWork
    LbgwLogResult_work = True
    Lffm = New LogResult_fm
    Lffm.InitializeComponent()
    Lffm.bt_zamknij.Visible = False
    Lffm.bt_przerwij.Visible = True
    Lffm.ss_pg1.Visible = LPGVisible
    Lffm.ss_pg1.Value = 0
    Lffm.ss_lbStatus.Visible = LLBVisible
    ' Without the control box, the title bar cannot close the window. Only the form's buttons can.
    Lffm.ControlBox = False
    Lffm.tx_Opis.Text = ""
    Lffm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Lffm.Location = New Point(0, 0)
    If (e.Argument IsNot Nothing AndAlso e.Argument.GetType().ToString() = "System.Boolean" AndAlso CBool(e.Argument) = True) Then
      If Lffm.Width < Screen.PrimaryScreen.WorkingArea.Width * 0.8 Then
        Lffm.Size = New Size(CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.8), CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.6))
      End If
    End If
    ' ShowDialog runs the form's message loop on the worker thread, so the form belongs to that
    ' thread and other code must reach it through Invoke.
    Lffm.ShowDialog()
    Lffm.Close()
    Lffm.Dispose()
    Lffm = Nothing
    ' Clearing the flag when the dialog closes ends the wait in CzekajNaZamkniecieLoguPrzyciski
    ' and turns PgStop into a no-op.
    LbgwLogResult_work = False
    LbgwLogResult.CancelAsync()
  End Sub

  ''' <summary>
  ''' worker po RunWorkerCompleted
  ''' </summary>
  Private Sub bw_Complete(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles LbgwLogResult.RunWorkerCompleted
    If Lffm IsNot Nothing Then
      Lffm.Close()
      Lffm.Dispose()
      Lffm = Nothing
    End If
    LbgwLogResult_work = False
  End Sub

  ''' <summary>
  ''' dodaje tekst w miejsce opis
  ''' </summary>
  ''' <param name="opis">nowy opis</param>
  Public Sub m(ByVal opis As String)
    Dim ff As DelegateSetLog = AddressOf SetLog_TS
    If Lffm IsNot Nothing Then
      ' Invoke is synchronous, so the caller waits until the form thread has added the text. When
      ' no window is open, or it closes meanwhile, the message is silently ignored.
      WywolajNaOknie(ff, New Object() {opis, LToFront})
    End If
  End Sub

  ''' <summary>
  ''' dodaje tekst RTF
  ''' </summary>
  Public Sub LogResultRTF(ByVal Opis As String)
    Dim ffRTF As DelegateSetLogRTF = AddressOf SetLog_TS_RTF
    If Lffm IsNot Nothing Then
      WywolajNaOknie(ffRTF, New Object() {Opis, LToFront})
    End If
  End Sub

  ''' <summary>
  ''' dodaje tekst Statusu
  ''' </summary>
  ''' <param name="opis">nowy opis</param>
  Public Sub LogInfoStatus(ByVal opis As String)
    Dim ff As DelegateSetInfoStatus = AddressOf SetInfoStatus_TS
    If Lffm IsNot Nothing Then
      WywolajNaOknie(ff, New Object() {opis})
    End If
  End Sub

  ''' <summary>
  ''' pokazuje przyciski
  ''' </summary>
  Public Sub LogPrzyciski()
    Dim ff As DelegateSetPrzyciski = AddressOf SetPrzyciski_TS
    If Lffm IsNot Nothing Then
      WywolajNaOknie(ff)
    End If
  End Sub

  ''' <summary>
  ''' lista na wierzch
  ''' </summary>
  Public Sub LogToFront()
    Dim ff As DelegateToFront = AddressOf SetLog_ToFront
    If Lffm IsNot Nothing Then
      WywolajNaOknie(ff)
    End If
  End Sub

  Public Sub LogProcent(ByVal prc As Integer)
    Dim ff As DelegateSetProcent = AddressOf SetProcent_TS
    If Lffm IsNot Nothing Then
      WywolajNaOknie(ff, New Object() {prc})
    End If
  End Sub

  Private Sub SetClose_TS()
    Lffm.TopMost = False
    Lffm.Refresh()
    ' Lets the form repaint before it closes.
    Application.DoEvents()
    Lffm.Close()
  End Sub

  Private Sub SetProcent_TS(ByVal prc As Integer)
    ' Clamps to 0..100, so 150 shows as 100 and -5 shows as 0.
    Lffm.ss_pg1.Value = If(prc >= 100, 100, If(prc <= 0, 0, prc))
    Lffm.Refresh()
    Application.DoEvents()
  End Sub

  Private Sub SetLog_ToFront()
    Lffm.BringLogToFront()
  End Sub

  Private Sub SetLog_TS(ByVal opis As String, ByVal ToFront As Boolean)
    Lffm.DodajTekst(opis, ToFront)
  End Sub

  Private Sub SetLog_TS_RTF(ByVal opis As String, ByVal ToFront As Boolean)
    Lffm.DodajTekstRTF(opis, ToFront)
  End Sub

  Private Sub SetInfoStatus_TS(ByVal opis As String)
    Lffm.DodajInfoStatus(opis)
  End Sub

  Private Sub SetPrzyciski_TS()
    Lffm.PokazPrzyciski()
  End Sub

  ''' <summary>
  ''' Invoke na oknie logu. Okno zamknięte lub wyczyszczone w międzyczasie niczego nie zmienia.
  ''' </summary>
  Private Sub WywolajNaOknie(ByVal Procedura As [Delegate], ByVal ParamArray Argumenty() As Object)
    Try
      Lffm.Invoke(Procedura, Argumenty)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Zamknięcie okienka View Progress
  ''' </summary>
  Public Sub PgStop()
    If LbgwLogResult_work Then
      Dim ff As DelegateClose = AddressOf SetClose_TS
      ' Closing the form on its own thread ends ShowDialog in bw_DoWork. A window that the user
      ' closed meanwhile needs nothing more.
      WywolajNaOknie(ff)
      LForm.BringToFront()
      ' Briefly setting TopMost lifts the caller's form above other windows. The next lines
      ' restore the value saved in PgStart.
      LForm.TopMost = True
      Application.DoEvents()
      LForm.TopMost = LFormTopMost
    End If
  End Sub

  ''' <summary>
  ''' czeka na zamknięcie przez Użytkownika
  ''' </summary>
  Public Sub CzekajNaZamkniecieLoguPrzyciski()
    Dim ll As Integer = 0
    While LbgwLogResult_work
      Thread.Sleep(500)
      ll = ll + 1
      ' Every fourth 500 ms pass, about every 2 seconds, pumps the caller's messages so its window
      ' is not fully frozen.
      If ll = 4 Then
        System.Windows.Forms.Application.DoEvents()
        ll = 0
      End If
    End While
  End Sub
End Class
