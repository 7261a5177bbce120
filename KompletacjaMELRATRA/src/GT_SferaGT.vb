' Wraps the InsERT Sfera automation objects so the rest of the program can start one module of the
' suite hidden: Subiekt, Rewizor, Gratyfikant, Gestor, or a Navireo session. Through it the
' program reads and sets a few session values, gets the business managers, and finally closes the
' session. SferaStart must run first. It records which module was chosen and whether Navireo is
' used, keeps the SQL connection and the form used for messages, and sets the flag that the window
' and close methods check. The window, close, read and manager methods branch first on CzyNavireo
' and then on RodzajProgramu to reach the single live module object. Failures are reported through
' OstatniKomunikatBledu and, when messages were enabled at start, are also shown through blad with
' the calling form brought forward.
Imports System.Data.SqlClient
Imports InsERT

''' <summary>
''' Each SferaStart call fills at most one of the module fields, the one chosen by the Navireo flag
''' or the product value. The later methods read only that field, so the stored product value and
''' the filled field must stay in step.
''' </summary>
Public Class GT_SferaGT
    ''' <summary>
    ''' Auto-implemented properties. The class writes their backing fields (_oGT, _oMELRATRA, _oRGT,
    ''' _oGGT, _oGeGT, _oNav) directly.
    ''' </summary>
    Public Property oGT As GT = Nothing
    ''' <summary>
    ''' Filled only when the product is gtaProduktSubiekt. It is the only module through which
    ''' MagazynId and UstawMagazyn work outside Navireo.
    ''' </summary>
    Public Property oMELRATRA As Subiekt = Nothing
    Public Property oRGT As Rewizor = Nothing
    Public Property oGGT As Gratyfikant = Nothing
    Public Property oGeGT As Gestor = Nothing
    ''' <summary>
    ''' Filled only on the Navireo path, which logs in directly and never uses oGT.
    ''' </summary>
    Public Property oNav As Navireo = Nothing
    ''' <summary>
    ''' Chooses which module field the other methods read. It is set only when a start succeeds, so
    ''' a failed start keeps the previous value.
    ''' </summary>
    Private _RodzajProgramu As ProduktEnum

    ''' <summary>
    ''' True only after the last SferaStart succeeded. SferaAppActivate, SetActiveWindowsSfera and
    ''' ZamknijSfera do nothing while it is False. The read and manager methods don't check it and
    ''' depend on their null checks or their Catch blocks instead.
    ''' </summary>
    Private Inited As Boolean = False

    ''' <summary>
    ''' SQL connection taken from the start data on success; ZamknijSfera passes it to ZamknijSQL
    ''' when asked to close the connection.
    ''' </summary>
    Private LMySQLConn As SqlConnection = Nothing
    Private LIdProcesu As Integer = 0
    Private _CzyNavireo As Boolean = False
    ''' <summary>
    ''' Stored by SferaStart so that every later method shows, or stays silent about, its errors the
    ''' same way the start did.
    ''' </summary>
    Private LPokazujKomunikaty As Boolean = False
    ''' <summary>
    ''' Form passed to MeTopMost before an error is shown. SetActiveWindowsSfera uses it when it
    ''' gets no form of its own.
    ''' </summary>
    Private LMeForm As Windows.Forms.Form
    ''' <summary>
    ''' Every operation clears this text on success, so it describes only the most recent call.
    ''' </summary>
    Private _OstatniKomunikatBledu As String = ""

    ''' <summary>
    ''' Empty constructor: nothing can be used until SferaStart succeeds.
    ''' </summary>
    Sub New()

    End Sub

    Public ReadOnly Property RodzajProgramu() As ProduktEnum
        Get
            Return _RodzajProgramu
        End Get
    End Property

    Public ReadOnly Property CzyNavireo() As Boolean
        Get
            Return _CzyNavireo
        End Get
    End Property

    Public ReadOnly Property OstatniKomunikatBledu() As String
        Get
            Return _OstatniKomunikatBledu
        End Get
    End Property

    'Funkcja uruchamiająca Sferę GT Insetrt
    Public Function SferaStart(ByVal myConnObj As StructBazaSQL_NonCOM, ByVal SferaRodzajProgramu As ProduktEnum, ByVal MeForm As Windows.Forms.Form, Optional ByVal PokazujKomunikaty As Boolean = True, Optional ByVal OtworzNowyProces As Boolean = True) As Boolean
        ' One result flag collects every failure: a missing input, a failed login, Nothing
        ' returned from Uruchom, or an exception. After the Try it decides both the cleanup and
        ' the value of Inited.
        Dim Wynik As Boolean = True

        LPokazujKomunikaty = PokazujKomunikaty
        LMeForm = MeForm
        ' Taken from the start data before any check, so even a rejected start leaves CzyNavireo
        ' matching the request.
        _CzyNavireo = myConnObj.Navireo
        Try
            ' All four values are required: server, database, operator id above zero and operator
            ' name. For example, GTUserId = 0 skips every module and ends with "Brak wymaganych
            ' danych do uruchomienia Sfery".
            If Not String.IsNullOrEmpty(myConnObj.SqlSrv) AndAlso
                        Not String.IsNullOrEmpty(myConnObj.SqlBaza) AndAlso
                        myConnObj.GTUserId > 0 AndAlso
                        Not String.IsNullOrEmpty(myConnObj.GTUserNazwiskoImie) Then

                If CzyNavireo Then
                    'Obsługa logowania dla przypadku Navireo
                    'W przypadku Navireo do Sfery nie przekazujemy hasła, ono jest przekazywane przy logowaniu do serwera aplikacji czyli tutaj
                    If myConnObj.GTUserHasloOdkodowaneOK Then
                        'Navireo
                        _oNav = New Navireo()
                        ' SQL authentication follows WinAuth and uses the SQL login and password.
                        ' The operator is identified by id with the decoded password, not by the
                        ' name and password used on the GT path. If Zaloguj throws, the new object
                        ' is already in _oNav, so the cleanup after the Try ends it.
                        _oNav.Zaloguj(myConnObj.SqlSrv, If(myConnObj.WinAuth, AutentykacjaEnum.gtaAutentykacjaWindows, AutentykacjaEnum.gtaAutentykacjaMieszana), myConnObj.SqlLogin, myConnObj.SqlHaslo, myConnObj.SqlBaza, "", "", AutentykacjaEnum.gtaAutentykacjaMieszana, myConnObj.GTUserId, myConnObj.GTUserHasloOdkodowane)
                        ' Hidden right after login; SetActiveWindowsSfera(True) is the way to show
                        ' it later.
                        _oNav.Okno.Widoczne = False
                        LIdProcesu = _oNav.IdentyfikatorProcesu
                        _RodzajProgramu = SferaRodzajProgramu
                        _OstatniKomunikatBledu = ""
                        _CzyNavireo = True
                    Else
                        ' No Navireo object is created here, so the cleanup finds nothing to end.
                        Wynik = False
                        _OstatniKomunikatBledu = "Błądu uruchamiania Sfery Naviero. Brak odkodowanego hasła"
                    End If
                Else
                    'Execute synchron with Subiekt GT
                    '-------------------------------------------
                    _oGT = New GT
                    ' The same product value later chooses, in the Select below, which typed field
                    ' receives the result of Uruchom.
                    _oGT.Produkt = SferaRodzajProgramu
                    'Parameters
                    _oGT.Serwer = myConnObj.SqlSrv
                    _oGT.Baza = myConnObj.SqlBaza
                    _oGT.Operator = myConnObj.GTUserNazwiskoImie
                    _oGT.OperatorHaslo = myConnObj.GTUserHaslo
                    ' With Windows authentication the SQL login and password are never set on the
                    ' GT object. Mixed mode passes both.
                    If myConnObj.WinAuth = True Then
                        _oGT.Autentykacja = AutentykacjaEnum.gtaAutentykacjaWindows
                    Else
                        _oGT.Autentykacja = AutentykacjaEnum.gtaAutentykacjaMieszana
                        _oGT.Uzytkownik = myConnObj.SqlLogin
                        _oGT.UzytkownikHaslo = myConnObj.SqlHaslo
                    End If

                    'Status okna - 1 (gtaSubiektStayOnTop) to widoczne głowne okno. 0 (gtaSubiektMinimizedToTaskbar) - ukryte główne okno
                    '4 - ukrycie okna programu - działa tylko, gdy okno jest otwarte - Dodaje program, Pokazuje błąd
                    '16 - Subiekt GT będzie uruchamiany w nowym procesie
                    Dim liUruchom As Integer
                    ' True passes 18 (16 + 2) and False passes 4. In every branch below, 0 is the
                    ' first argument to Uruchom.
                    If OtworzNowyProces Then
                        liUruchom = 16 + 2
                    Else
                        liUruchom = 4
                    End If

                    'Execute synchron with Subiekt GT
                    '-------------------------------------------
                    Select Case SferaRodzajProgramu
                        ' A product not listed in this Select starts no module and still leaves
                        ' Wynik True.
                        Case ProduktEnum.gtaProduktSubiekt
                            _oMELRATRA = _oGT.Uruchom(0, liUruchom)
                            ' Nothing from Uruchom counts as a failed start. Wynik becomes False,
                            ' which leads to the message below and the cleanup.
                            If _oMELRATRA Is Nothing Then
                                Wynik = False
                            Else
                                ' Each started module is hidden at once in the same way, and its
                                ' process id is recorded.
                                _oMELRATRA.Okno.Widoczne = False
                                LIdProcesu = _oMELRATRA.IdentyfikatorProcesu
                            End If
                        Case ProduktEnum.gtaProduktRewizor
                            _oRGT = _oGT.Uruchom(0, liUruchom)
                            If _oRGT Is Nothing Then
                                Wynik = False
                            Else
                                _oRGT.Okno.Widoczne = False
                                LIdProcesu = _oRGT.IdentyfikatorProcesu
                            End If
                        Case ProduktEnum.gtaProduktGratyfikant
                            _oGGT = _oGT.Uruchom(0, liUruchom)
                            If _oGGT Is Nothing Then
                                Wynik = False
                            Else
                                _oGGT.Okno.Widoczne = False
                                LIdProcesu = _oGGT.IdentyfikatorProcesu
                            End If
                        Case ProduktEnum.gtaProduktGestor
                            _oGeGT = _oGT.Uruchom(0, liUruchom)
                            If _oGeGT Is Nothing Then
                                Wynik = False
                            Else
                                _oGeGT.Okno.Widoczne = False
                                LIdProcesu = _oGeGT.IdentyfikatorProcesu
                            End If
                    End Select

                    'End Execute synchron with Subiekt GT
                    '-------------------------------------------
                    If Wynik Then
                        'End Execute synchron with Subiekt GT
                        '-------------------------------------------
                        _OstatniKomunikatBledu = ""
                        ' Cleared only when the GT path succeeds, so later methods read the typed
                        ' module fields and not oNav.
                        _CzyNavireo = False
                    Else
                        ' The GT path sets Wynik False only when Uruchom returns Nothing, so this
                        ' message covers only that case.
                        _OstatniKomunikatBledu = "Nie wybrano podmiotu mającego uruchomioną Sferę GT"
                    End If
                End If

            Else
                _OstatniKomunikatBledu = "Brak wymaganych danych do uruchomienia Sfery"
                Wynik = False
            End If
            ' Only a successful start stores the product and the SQL connection, so a failed retry
            ' doesn't replace the connection that ZamknijSfera would close.
            If Wynik = True Then
                _RodzajProgramu = SferaRodzajProgramu

                LMySQLConn = myConnObj.SqlConn
            Else
                ' A failure without an exception is shown only when messages were requested. The
                ' form is raised first, and DoEvents lets pending window messages run afterwards.
                If PokazujKomunikaty Then
                    MeTopMost(MeForm)
                    blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                    Windows.Forms.Application.DoEvents()
                End If
            End If
        Catch ex As Exception
            Wynik = False
            ' The exception text replaces any earlier message. blad_opis gets the connection and
            ' database from the start data.
            _OstatniKomunikatBledu = blad_opis("Błąd Sfery uruchamiania Insert. Opis błędu: ", ex, myConnObj.SqlConn, myConnObj.SqlBaza, True, False)
            If PokazujKomunikaty Then
                MeTopMost(MeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
        End Try

        ' After any failure a module started here is ended and every module reference is dropped,
        ' so no later call can reach a half-started session.
        If Not Wynik Then
            ' Each Zakoncz has its own Try, so one module failing to end doesn't stop the loop.
            ' The call is late-bound on Object because the fields have different types.
            For Each Modul As Object In {_oMELRATRA, _oRGT, _oGGT, _oGeGT, _oNav}
                Try
                    If Modul IsNot Nothing Then Modul.Zakoncz()
                Catch ex As Exception
                End Try
            Next
            _oMELRATRA = Nothing
            _oRGT = Nothing
            _oGGT = Nothing
            _oGeGT = Nothing
            _oNav = Nothing

            ' The launcher is dropped last, after every module reference has been cleared.
            _oGT = Nothing
        End If

        ' Inited reflects only the latest call. A failed restart therefore turns off the window
        ' and close methods even if an earlier start had succeeded.
        Inited = Wynik
        Return Wynik

    End Function

    'Wyświetla okno aplikacji Sfera
    Public Sub SferaAppActivate()
        ' Brings the live module's process to the foreground through AppActivate with its process
        ' id. Any exception is swallowed, and OstatniKomunikatBledu is left unchanged.
        If Inited = True Then
            Try
                If CzyNavireo Then
                    If Not oNav Is Nothing Then
                        AppActivate(oNav.IdentyfikatorProcesu)
                    End If
                Else
                    ' Only the field matching the stored product is checked. If that field is
                    ' Nothing, the method ends without any effect.
                    Select Case RodzajProgramu
                        Case ProduktEnum.gtaProduktSubiekt
                            If Not oMELRATRA Is Nothing Then
                                AppActivate(oMELRATRA.IdentyfikatorProcesu)
                            End If
                        Case ProduktEnum.gtaProduktRewizor
                            If Not oRGT Is Nothing Then
                                AppActivate(oRGT.IdentyfikatorProcesu)
                            End If
                        Case ProduktEnum.gtaProduktGratyfikant
                            If Not oGGT Is Nothing Then
                                AppActivate(oGGT.IdentyfikatorProcesu)
                            End If
                        Case ProduktEnum.gtaProduktGestor
                            If Not oGeGT Is Nothing Then
                                AppActivate(oGeGT.IdentyfikatorProcesu)
                            End If
                    End Select
                End If
            Catch ex As Exception

            End Try
            Windows.Forms.Application.DoEvents()
        End If
    End Sub
    'Ustawia okno aplikacji Sfery
    Public Sub SetActiveWindowsSfera(ByVal OknoInsertAktywne As Boolean, Optional ByVal MeForm As Windows.Forms.Form = Nothing)
        ' True makes the module window visible, activates it, and then brings its process forward.
        ' DoEvents runs between the steps so pending window messages are handled. False hides the
        ' window and raises this program's form instead.
        If Inited = True Then
            If OknoInsertAktywne Then
                Try
                    If CzyNavireo Then
                        If Not oNav Is Nothing Then
                            ' The Navireo session and each GT module follow the same order:
                            ' Widoczne, then Aktywuj, then AppActivate.
                            oNav.Okno.Widoczne = True
                            Windows.Forms.Application.DoEvents()
                            oNav.Okno.Aktywuj()
                            Windows.Forms.Application.DoEvents()
                            AppActivate(oNav.IdentyfikatorProcesu)
                            Windows.Forms.Application.DoEvents()
                        End If
                    Else
                        Select Case RodzajProgramu
                            Case ProduktEnum.gtaProduktSubiekt
                                If Not oMELRATRA Is Nothing Then
                                    oMELRATRA.Okno.Widoczne = True
                                    Windows.Forms.Application.DoEvents()
                                    oMELRATRA.Okno.Aktywuj()
                                    Windows.Forms.Application.DoEvents()
                                    AppActivate(oMELRATRA.IdentyfikatorProcesu)
                                    Windows.Forms.Application.DoEvents()
                                End If
                            Case ProduktEnum.gtaProduktRewizor
                                If Not oRGT Is Nothing Then
                                    oRGT.Okno.Widoczne = True
                                    Windows.Forms.Application.DoEvents()
                                    oRGT.Okno.Aktywuj()
                                    Windows.Forms.Application.DoEvents()
                                    AppActivate(oRGT.IdentyfikatorProcesu)
                                    Windows.Forms.Application.DoEvents()
                                End If
                            Case ProduktEnum.gtaProduktGratyfikant
                                If Not oGGT Is Nothing Then
                                    oGGT.Okno.Widoczne = True
                                    Windows.Forms.Application.DoEvents()
                                    oGGT.Okno.Aktywuj()
                                    Windows.Forms.Application.DoEvents()
                                    AppActivate(oGGT.IdentyfikatorProcesu)
                                    Windows.Forms.Application.DoEvents()
                                End If
                            Case ProduktEnum.gtaProduktGestor
                                If Not oGeGT Is Nothing Then
                                    oGeGT.Okno.Widoczne = True
                                    Windows.Forms.Application.DoEvents()
                                    oGeGT.Okno.Aktywuj()
                                    Windows.Forms.Application.DoEvents()
                                    AppActivate(oGeGT.IdentyfikatorProcesu)
                                    Windows.Forms.Application.DoEvents()
                                End If
                        End Select
                    End If


                Catch ex As Exception

                End Try
                ' Runs even when one of the window calls above threw and the exception was
                ' swallowed.
                Windows.Forms.Application.DoEvents()
            Else
                Try
                    If CzyNavireo Then
                        If Not oNav Is Nothing Then
                            oNav.Okno.Widoczne = False
                        End If
                    Else
                        Select Case RodzajProgramu
                            Case ProduktEnum.gtaProduktSubiekt
                                If Not oMELRATRA Is Nothing Then
                                    oMELRATRA.Okno.Widoczne = False
                                End If
                            Case ProduktEnum.gtaProduktRewizor
                                If Not oRGT Is Nothing Then
                                    oRGT.Okno.Widoczne = False
                                End If
                            Case ProduktEnum.gtaProduktGratyfikant
                                If Not oGGT Is Nothing Then
                                    oGGT.Okno.Widoczne = False
                                End If
                            Case ProduktEnum.gtaProduktGestor
                                If Not oGeGT Is Nothing Then
                                    oGeGT.Okno.Widoczne = False
                                End If
                        End Select
                    End If

                Catch ex As Exception

                End Try
                ' The form argument takes priority; calling without it raises the form stored by
                ' SferaStart.
                MeTopMost(If(MeForm, LMeForm))
            End If
        End If
    End Sub

    'Zamyka wszystkie obiekty i połączenia z Sferą
    Public Sub ZamknijSfera(Optional ByVal ZamknijPolaczenieSQL As Boolean = True)
        ' Only the module matching the stored product, or the Navireo session, is ended. Nothing
        ' happens unless the last start succeeded.
        If Inited = True Then
            If CzyNavireo Then
                If Not oNav Is Nothing Then
                    'Close object
                    Try
                        If Not oNav Is Nothing Then
                            oNav.Zakoncz()
                        End If
                        ' Waits two seconds after Zakoncz before the COM release. If Zakoncz
                        ' throws, the release and the clearing of the field are skipped because
                        ' the empty Catch takes over.
                        System.Threading.Thread.Sleep(2000)
                        If Not oNav Is Nothing Then
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(oNav)
                            oNav = Nothing
                        End If
                    Catch oEx1 As Exception
                    End Try
                    'End Close object
                    '-------------------------------------------
                End If
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        'Close object
                        Try
                            ' The same end, wait, release and clear steps repeat for each product.
                            ' The field is set to Nothing only after ReleaseComObject returns.
                            If Not oMELRATRA Is Nothing Then
                                oMELRATRA.Zakoncz()
                            End If
                            System.Threading.Thread.Sleep(2000)
                            If Not oMELRATRA Is Nothing Then
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(oMELRATRA)
                                oMELRATRA = Nothing
                            End If

                        Catch oEx1 As Exception
                        End Try
                        'End Close object
                        '-------------------------------------------
                    Case ProduktEnum.gtaProduktRewizor
                        'Close object
                        Try
                            If Not oRGT Is Nothing Then
                                oRGT.Zakoncz()
                            End If
                            System.Threading.Thread.Sleep(2000)
                            If Not oRGT Is Nothing Then
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(oRGT)
                                oRGT = Nothing
                            End If
                        Catch oEx1 As Exception
                        End Try
                        'End Close object
                        '-------------------------------------------
                    Case ProduktEnum.gtaProduktGratyfikant
                        'Close object
                        Try
                            If Not oGGT Is Nothing Then
                                oGGT.Zakoncz()
                            End If
                            System.Threading.Thread.Sleep(2000)
                            If Not oGGT Is Nothing Then
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(oGGT)
                                oGGT = Nothing
                            End If
                        Catch oEx1 As Exception
                        End Try
                        'End Close object
                        '-------------------------------------------
                    Case ProduktEnum.gtaProduktGestor
                        'Close object
                        Try
                            If Not oGeGT Is Nothing Then
                                oGeGT.Zakoncz()
                            End If
                            System.Threading.Thread.Sleep(2000)
                            If Not oGeGT Is Nothing Then
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(oGeGT)
                                oGeGT = Nothing
                            End If
                        Catch oEx1 As Exception
                        End Try

                End Select
            End If

            ' The SQL connection is closed by default. Passing False keeps it open for other users
            ' of that connection.
            If ZamknijPolaczenieSQL Then
                'Close all connections
                ZamknijSQL(LMySQLConn)
            End If
        End If
    End Sub

    'ID wybranego magazynu
    Public Function MagazynId() As Integer
        ' -1 is the failure value. It is also returned, with an empty error text, when a GT
        ' session is not Subiekt; for example, a Rewizor session gives -1 and no message.
        Dim li As Integer = -1
        Try
            If CzyNavireo Then
                li = oNav.MagazynId
            Else
                If RodzajProgramu = ProduktEnum.gtaProduktSubiekt Then
                    li = oMELRATRA.MagazynId
                End If
            End If
            _OstatniKomunikatBledu = ""

        Catch ex As Exception
            ' blad_opis receives no connection or database here, unlike in SferaStart.
            _OstatniKomunikatBledu = blad_opis("Błąd odczytania danych magazynu. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            li = -1
        End Try
        Return li
    End Function
    Public Function OperatorId() As Integer
        ' A module field that is Nothing gives -1 without an error text. Only an exception fills
        ' OstatniKomunikatBledu.
        Dim li As Integer = -1
        Try
            If CzyNavireo Then
                li = oNav.OperatorId
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        If Not oMELRATRA Is Nothing Then
                            li = oMELRATRA.OperatorId
                        End If
                    Case ProduktEnum.gtaProduktRewizor
                        If Not oRGT Is Nothing Then
                            li = oRGT.OperatorId
                        End If
                    Case ProduktEnum.gtaProduktGratyfikant
                        If Not oGGT Is Nothing Then
                            li = oGGT.OperatorId
                        End If
                    Case ProduktEnum.gtaProduktGestor
                        If Not oGeGT Is Nothing Then
                            li = oGeGT.OperatorId
                        End If
                End Select
            End If
            _OstatniKomunikatBledu = ""

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd odczytania danych operatora. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            li = -1
        End Try
        Return li
    End Function

    'Ustawia wybrany magazyn
    Public Function UstawMagazyn(ByVal IdMagazynu As Integer) As Boolean
        Dim Wynik As Boolean = False
        ' An id of 0 or below returns False without touching the module or the error text.
        If IdMagazynu > 0 Then
            Try
                If CzyNavireo Then
                    oNav.MagazynId = IdMagazynu
                    Wynik = True
                Else
                    ' Outside Navireo only Subiekt accepts a warehouse. Other products return
                    ' False with an empty error text.
                    If RodzajProgramu = ProduktEnum.gtaProduktSubiekt Then
                        oMELRATRA.MagazynId = IdMagazynu
                        Wynik = True
                    End If
                End If

                _OstatniKomunikatBledu = ""

            Catch ex As Exception
                _OstatniKomunikatBledu = blad_opis("Błąd ustawienia magazynu. ", ex, Nothing, Nothing, True, False)

                If LPokazujKomunikaty Then
                    MeTopMost(LMeForm)
                    blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                    Windows.Forms.Application.DoEvents()
                End If
                Wynik = False
            End Try
        End If
        Return Wynik
    End Function


#Region "Dostępne managery"
    ''' <summary>
    ''' Returns Nothing either with "Obiekt nie wspierany przez program" for Gratyfikant, or with an
    ''' exception text. Callers must check for Nothing and then read OstatniKomunikatBledu. In
    ''' Navireo mode the manager is always requested from oNav.
    ''' </summary>
    Public Function KhManager() As KontrahenciManager
        Dim liObj As KontrahenciManager = Nothing

        Try
            ' Cleared first, so a text remains only for an unsupported module or an error.
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                ' If oNav is Nothing, reading it throws, and the Catch reports the error and
                ' returns Nothing.
                liObj = oNav.KontrahenciManager
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        liObj = oMELRATRA.KontrahenciManager
                    Case ProduktEnum.gtaProduktRewizor
                        liObj = oRGT.KontrahenciManager
                    Case ProduktEnum.gtaProduktGestor
                        liObj = oGeGT.KontrahenciManager
                    Case Else
                        _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End Select
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera kontrahentów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function

    ''' <summary>
    ''' Available from Subiekt and Gestor, or from Navireo. Rewizor and Gratyfikant get the
    ''' unsupported-object message.
    ''' </summary>
    Public Function TwManager() As TowaryManager
        Dim liObj As TowaryManager = Nothing

        Try
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                liObj = oNav.TowaryManager
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        liObj = oMELRATRA.TowaryManager
                    Case ProduktEnum.gtaProduktGestor
                        liObj = oGeGT.TowaryManager
                    Case Else
                        _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End Select
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera towarów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function

    ''' <summary>
    ''' Available only from Subiekt outside Navireo; every other product gets the unsupported-object
    ''' message.
    ''' </summary>
    Public Function DokManager() As SuDokumentyManager
        Dim liObj As SuDokumentyManager = Nothing

        Try
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                liObj = oNav.SuDokumentyManager
            Else
                If RodzajProgramu = ProduktEnum.gtaProduktSubiekt Then
                    liObj = oMELRATRA.SuDokumentyManager
                Else
                    _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End If
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera dokumentów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function

    ''' <summary>
    ''' Available from Subiekt and Rewizor, or from Navireo. The Catch reuses the document-manager
    ''' error text.
    ''' </summary>
    Public Function FinManager() As FinManager
        Dim liObj As FinManager = Nothing

        Try
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                liObj = oNav.FinManager
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        liObj = oMELRATRA.FinManager
                    Case ProduktEnum.gtaProduktRewizor
                        liObj = oRGT.FinManager
                    Case Else
                        _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End Select
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera dokumentów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function

    ''' <summary>
    ''' Same product support as FinManager: Subiekt, Rewizor, or Navireo.
    ''' </summary>
    Public Function WycBankManager() As WyciagiBankoweManager
        Dim liObj As WyciagiBankoweManager = Nothing

        Try
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                liObj = oNav.WyciagiBankoweManager
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktSubiekt
                        liObj = oMELRATRA.WyciagiBankoweManager
                    Case ProduktEnum.gtaProduktRewizor
                        liObj = oRGT.WyciagiBankoweManager
                    Case Else
                        _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End Select
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera dokumentów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function


    ''' <summary>
    ''' Outside Navireo only Rewizor supplies this manager; Subiekt, Gratyfikant and Gestor get the
    ''' unsupported-object message.
    ''' </summary>
    Public Function DkrManager() As DkrManager
        Dim liObj As DkrManager = Nothing

        Try
            _OstatniKomunikatBledu = ""
            If CzyNavireo Then
                liObj = oNav.DkrManager
            Else
                Select Case RodzajProgramu
                    Case ProduktEnum.gtaProduktRewizor
                        liObj = oRGT.DkrManager
                    Case Else
                        _OstatniKomunikatBledu = "Obiekt nie wspierany przez program"
                End Select
            End If

        Catch ex As Exception
            _OstatniKomunikatBledu = blad_opis("Błąd ustawienia managera dokumentów. ", ex, Nothing, Nothing, True, False)

            If LPokazujKomunikaty Then
                MeTopMost(LMeForm)
                blad(OstatniKomunikatBledu, Nothing, Nothing, Nothing)
                Windows.Forms.Application.DoEvents()
            End If
            liObj = Nothing
        End Try
        Return liObj
    End Function
#End Region


End Class
