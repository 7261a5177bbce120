' Klasy programu (KompletacjaMELRATRA): wybór okresu i magazynu, ustawienia, okno logu, pasek postępu, sesja Sfery.
Imports KompletacjaMELRATRA
Imports InsERT

''' <summary>
''' Tests the WinForms classes of KompletacjaMELRATRA on real, shown forms. Modal dialogs are driven
''' by the ZKomunikatami timer, and windows owned by another thread are read through Invoke.
''' </summary>
Public Class TestyProgramu

    <Fact>
    Public Sub WyborDaty_OkresyDialogiIBledy()
        Using Okno As New Form
            Dim Link As New LinkLabel
            Okno.Controls.Add(Link) : Okno.Show()
            Dim Wybor As New GT_WyborDaty, Zmiany As Integer = 0
            ' Counts PoZmianieDaty events, which is checked against a lower bound at the end.
            AddHandler Wybor.PoZmianieDaty, Sub() Zmiany += 1
            ' Init shows the starting period on the link as its name followed by " ▼".
            Assert.True(Wybor.Init(Link, enumWyborDatyOkresy.Ostatnie30Dni))
            Assert.Equal("ostatnie 30 dni ▼", Link.Text)
            ' Kw is the first day of the current quarter. In month 5, ((5 - 1) \ 3) * 3 + 1 = 4,
            ' so the quarter starts on the first of month 4. Mc is the first day of the current
            ' month.
            Dim d As Date = Today, Kw As New Date(d.Year, ((d.Month - 1) \ 3) * 3 + 1, 1), Mc As New Date(d.Year, d.Month, 1)
            ' Each entry holds the expected first and last day at midnight. Nieokreslony uses
            ' fixed far bounds.
            Dim Okresy As New Dictionary(Of enumWyborDatyOkresy, Date()) From {
                {enumWyborDatyOkresy.Ostatnie30Dni, {d.AddDays(-30), d}}, {enumWyborDatyOkresy.BiezacyDzien, {d, d}}, {enumWyborDatyOkresy.Ostatnie7Dni, {d.AddDays(-7), d}},
                {enumWyborDatyOkresy.Ostatnie60Dni, {d.AddDays(-60), d}}, {enumWyborDatyOkresy.BiezacyMiesiac, {Mc, Mc.AddMonths(1).AddDays(-1)}},
                {enumWyborDatyOkresy.PoprzedniMiesiac, {Mc.AddMonths(-1), Mc.AddDays(-1)}}, {enumWyborDatyOkresy.BiezacyKwartal, {Kw, Kw.AddMonths(3).AddDays(-1)}},
                {enumWyborDatyOkresy.BiezacyRok, {New Date(d.Year, 1, 1), New Date(d.Year, 12, 31)}}, {enumWyborDatyOkresy.Nieokreslony, {#1/1/1901#, #12/31/2099#}}}
            For Each o In Okresy
                Assert.True(Wybor.ZmienOkresWyswietlany(o.Key))
                ' Adding 86399 seconds means DataDo must be the last second of the end day, while
                ' DataOd stays at midnight.
                Assert.Equal({o.Value(0), o.Value(1).AddSeconds(86399)}, {Wybor.DataOd, Wybor.DataDo})
                Assert.Equal(o.Key, Wybor.WybranyRodzajOkresu)
            Next
            Assert.True(Wybor.DataDowolna)
            Assert.True(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.BiezacyTydzien))
            ' The week depends on the current culture: it starts on its FirstDayOfWeek and ends
            ' one second before the seventh day after that.
            Assert.Equal(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek, Wybor.DataOd.DayOfWeek)
            Assert.Equal(Wybor.DataOd.AddDays(7).AddSeconds(-1), Wybor.DataDo)
            Assert.True(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyDzien, #3/5/2024#))
            ' A chosen day is shown on the link as year/month/day.
            Assert.Equal({#3/5/2024#, "2024/03/05 ▼"}, {Wybor.DataOd, CObj(Link.Text)})
            Assert.True(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyMiesiac, #2/15/2024#))
            ' A date inside a month widens to the whole month, here up to the 29th of a leap-year
            ' February.
            Assert.Equal({#2/1/2024#, #2/29/2024 11:59:59 PM#}, {Wybor.DataOd, Wybor.DataDo})
            Assert.True(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyRok, #2/15/2024#))
            Assert.Equal("Rok: 2024 ▼", Link.Text)
            Assert.True(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyOkres, #3/1/2024#, #3/10/2024#))
            Assert.Equal("2024/03/01 - 2024/03/10 ▼", Link.Text)
            ' Reversed dates are rejected with a dialog that repeats both dates in the order
            ' given.
            Assert.Equal({"Błędne daty do ustawienia okresu: 2024/03/10 - 2024/03/01"}, ZKomunikatami(Sub() Assert.False(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyOkres, #3/10/2024#, #3/1/2024#))).ToArray())
            ' DowolnyRok without a date fails with a dialog showing two empty dates.
            Assert.Equal({"Błędne daty okresu:  - "}, ZKomunikatami(Sub() Assert.False(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyRok))).ToArray())
            Assert.Equal({"Błedny parametr: okres startowy"}, ZKomunikatami(Sub() Assert.False(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.BrakWyboru))).ToArray())
            ' The trailing False suppresses the dialog. The failed change also leaves the link
            ' text from the last valid period, as checked next.
            Assert.Empty(ZKomunikatami(Sub() Assert.False(Wybor.ZmienOkresWyswietlany(enumWyborDatyOkresy.DowolnyMiesiac, Nothing, Nothing, False))))
            Assert.Equal("2024/03/01 - 2024/03/10 ▼", Link.Text)
            ' okna wyboru dnia, okresu, miesiąca i roku
            ZKomunikatami(Sub() CType(Pole(Wybor, "MnuDownDz"), ToolStripMenuItem).PerformClick(),
                          NaOknie(Of fm_FormFiltrDowolnyOkres)(Sub(f)
                                                                   ' The single-day dialog hides the end-date picker.
                                                                   ' Setting dt_Od and pressing OK must make the whole
                                                                   ' of that day the period.
                                                                   Assert.False(f.dt_Do.Visible)
                                                                   f.dt_Od.Value = #4/2/2024# : f.bt_Ok.PerformClick()
                                                               End Sub))
            Assert.Equal({#4/2/2024#, #4/2/2024 11:59:59 PM#, "2024/04/02 ▼"}, {Wybor.DataOd, Wybor.DataDo, CObj(Link.Text)})
            ZKomunikatami(Sub() CType(Pole(Wybor, "MnuDownOkres"), ToolStripMenuItem).PerformClick(),
                          NaOknie(Of fm_FormFiltrDowolnyOkres)(Sub(f)
                                                                   ' The period dialog opens with the currently chosen
                                                                   ' day as its start.
                                                                   Assert.Equal(#4/2/2024#, f.dt_Od.Value)
                                                                   f.dt_Do.Value = #4/20/2024# : f.bt_Ok.PerformClick()
                                                               End Sub))
            Assert.Equal("2024/04/02 - 2024/04/20 ▼", Link.Text)
            ZKomunikatami(Sub() CType(Pole(Wybor, "MnuDownMc"), ToolStripMenuItem).PerformClick(),
                          NaOknie(Of fm_FormFiltrDowolnyMiesiacRok)(Sub(f)
                                                                        ' cb_Miesiac is zero-based. Index 3 is the fourth
                                                                        ' month, the month of the period chosen just before;
                                                                        ' index 1 picks the second month of the same year.
                                                                        Assert.Equal(3, f.cb_Miesiac.SelectedIndex)
                                                                        f.cb_Miesiac.SelectedIndex = 1 : f.bt_Ok.PerformClick()
                                                                    End Sub))
            ' The month name comes from the current culture, just as the link text does.
            Assert.Equal({#2/1/2024#, #2/29/2024 11:59:59 PM#, f_NazwaMiesiaca(2) & " 2024 ▼"}, {Wybor.DataOd, Wybor.DataDo, CObj(Link.Text)})
            ZKomunikatami(Sub() CType(Pole(Wybor, "MnuDownRok"), ToolStripMenuItem).PerformClick(),
                          NaOknie(Of fm_FormFiltrDowolnyMiesiacRok)(Sub(f)
                                                                        ' The year dialog hides the month combo, and the
                                                                        ' chosen year becomes the whole year.
                                                                        Assert.False(f.cb_Miesiac.Visible)
                                                                        f.nm_Rok.Value = 2023 : f.bt_Ok.PerformClick()
                                                                    End Sub))
            Assert.Equal({#1/1/2023#, #12/31/2023 11:59:59 PM#, "Rok: 2023 ▼"}, {Wybor.DataOd, Wybor.DataDo, CObj(Link.Text)})
            ZKomunikatami(Sub() CType(Pole(Wybor, "MnuDownRok"), ToolStripMenuItem).PerformClick(),
                          NaOknie(Of fm_FormFiltrDowolnyMiesiacRok)(Sub(f) f.bt_Anuluj.PerformClick()))
            ' Cancelling the year dialog leaves the period and the link unchanged.
            Assert.Equal("Rok: 2023 ▼", Link.Text)
            ' The bound is below the number of successful changes in this test: nine in the loop,
            ' five direct ones and four through dialogs.
            Assert.True(Zmiany > 15)
            Wybor.Zakoncz()
            ' The link started with empty text, so Zakoncz returning it to "" is consistent with
            ' restoring the text it had before Init.
            Assert.Equal("", Link.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the expected month name the same way the link shows it, from the current culture.
    ''' </summary>
    Private Function f_NazwaMiesiaca(m As Integer) As String
        Return Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(m)
    End Function

    <Fact>
    Public Sub WyborMagazynu_ZBazy()
        Using Okno As New Form, Con = NowePolaczenie()
            Dim Link As New LinkLabel With {.Text = "Magazyn"}
            Okno.Controls.Add(Link) : Okno.Show()
            Dim Mag As New GT_WyborMagazynu, Zmiany As Integer = 0
            ' Init with 0 ends on the warehouse marked as main, which has id 1. Its link text is
            ' the symbol, " - " and the name, followed by " ▼".
            Assert.True(Mag.Init(Link, Con, 0, True))
            ' The handler is added after Init, so only the two successful WybierzMagazyn calls
            ' below are counted; the failed 99 is not.
            Mag.DodajUruchomienieProceduryPoZmianieMagazynu(Sub() Zmiany += 1)
            Assert.Equal({"1", "True", "False", "MAG - Magazyn glowny ▼"}, {Mag.MagazynId.ToString, Mag.MagazynGlowny.ToString, Mag.MagazynDowolny.ToString, Link.Text})
            Assert.True(Mag.WybierzMagazyn(2))
            Assert.Equal({"2", "False", "SUR - Magazyn surowcow"}, {Mag.MagazynId.ToString, Mag.MagazynGlowny.ToString, Mag.MagazynNazwa})
            ' -1 selects "(dowolny)" and sets MagazynDowolny.
            Assert.True(Mag.WybierzMagazyn(-1))
            Assert.Equal({"-1", "True", "(dowolny) ▼"}, {Mag.MagazynId.ToString, Mag.MagazynDowolny.ToString, Link.Text})
            Assert.False(Mag.WybierzMagazyn(99))
            Assert.Equal(2, Zmiany)
            Mag.Zakoncz()
            ' Zakoncz puts back the link text that was set before Init.
            Assert.Equal("Magazyn", Link.Text)
            Assert.False(New GT_WyborMagazynu().Init(Link, Con, 99, False))
            ' Init with -1 and the last argument False throws, while an unknown id only returns
            ' False.
            Assert.Throws(Of Exception)(Function() New GT_WyborMagazynu().Init(Link, Con, -1, False))
        End Using
    End Sub

    <Fact>
    Public Sub Konfiguracja_PokazZapiszIBrakWyboru()
        ' fm_Konfiguracja reads the shared Form1.DTMagazyny and Form1.konf when it is shown, so
        ' both are set before creating it.
        Form1.DTMagazyny = New DataTable
        Form1.DTMagazyny.Columns.Add("mag_id", GetType(Integer)) : Form1.DTMagazyny.Columns.Add("mag_symbol") : Form1.DTMagazyny.Columns.Add("mag_nazwa")
        Form1.DTMagazyny.Rows.Add(1, "MAG", "Magazyn glowny") : Form1.DTMagazyny.Rows.Add(2, "SUR", "Magazyn surowcow")
        Form1.konf = New Form1.Konfiguracja With {.VInt1 = 2, .VInt2 = 2, .VBool1 = True, .VBool7 = True}
        Using fm As New fm_Konfiguracja
            fm.Show()
            Assert.Equal({"PAi - Paragon Imienny ▼", "Magazyn surowcow ▼"}, {fm.lk_DomyslnyDokument.Text, fm.lk_MagazynSurowcow.Text})
            ' Checking ch_Kategoria below is what turns VBool6 on in the saved configuration, as
            ' the read-back shows.
            Assert.Equal({True, False, True}, {fm.ch_PominRezerwacja.Checked, fm.ch_Kategoria.Checked, fm.ch_Podtytul.Checked})
            Assert.NotNull(fm.Icon) : Assert.NotNull(fm.bt_Zapisz.Image) : Assert.NotNull(fm.bt_Anuluj.Image)
            fm.ch_Kategoria.Checked = True
            fm.bt_Zapisz.PerformClick()
            ' A successful save hides the form.
            Assert.False(fm.Visible)
        End Using
        ' A fresh Konfiguracja reading the stored values proves the save persisted. This test
        ' therefore writes to the real configuration store.
        Dim Odczyt As New Form1.Konfiguracja
        Odczyt.ReadConfig()
        Assert.Equal({2, 2}, {Odczyt.VInt1, Odczyt.VInt2})
        Assert.Equal({True, False, True, True}, {Odczyt.VBool1, Odczyt.VBool2, Odczyt.VBool6, Odczyt.VBool7})
        Form1.konf.VInt1 = 10 : Form1.konf.VInt2 = -1 : Form1.konf.VBool6 = False
        Using fm As New fm_Konfiguracja
            fm.Show()
            ' VInt1 10 matches no document kind, so the link shows "Wybierz". VInt2 -1 shows the
            ' option of using the realisation warehouse.
            Assert.Equal({"Wybierz", "Taki sam jak magazyn realizacji ▼"}, {fm.lk_DomyslnyDokument.Text, fm.lk_MagazynSurowcow.Text})
            fm.bt_Zapisz.PerformClick()
            ' The save is refused: the form stays visible and the stored configuration keeps the
            ' earlier values, VBool6 included.
            Assert.True(fm.Visible)
            Assert.Equal(10, Form1.konf.VInt1)
            fm.bt_Anuluj.PerformClick()
        End Using
        Odczyt.ReadConfig()
        Assert.Equal({2, 2}, {Odczyt.VInt1, Odczyt.VInt2})
        Assert.True(Odczyt.VBool6)
    End Sub

    <Fact>
    Public Sub LogResult_TekstZnacznikiStanIPrzyciski()
        Using Okno As New Form
            Okno.Show()
            Dim Log As New LogResult
            ' PgStart opens LogResult_fm and marks the log as working. The window's controls are
            ' read only through Fm.Invoke, which runs the reads on the thread that owns them.
            Log.PgStart(True, True, Okno, False, True)
            Assert.True(Log.ProgressWork)
            Dim Fm As LogResult_fm = CType(Pole(Log, "Lffm"), LogResult_fm)
            Log.m("Pierwsza linia" & vbLf)
            ' Tags map to formatting: b is bold, i is italic, r is red, g is green and cr is a
            ' line break. The tags themselves must not appear in the text.
            Log.LogResultRTF("<b>Gruby</b> zwykly<cr><r>czerwony</r> <g>zielony</g> <i>kursywa</i>")
            Log.LogInfoStatus("Przetwarzanie")
            ' 150 is shown as 100 on the progress bar.
            Log.LogProcent(150)
            Dim Tekst As String = "", Pogrubiony As Boolean, Czerwony As Color, Zielony As Color, Kursywa As Boolean, Status As String = "", Procent As Integer
            Fm.Invoke(Sub()
                          ' Carriage returns are removed so the text indexes used for Select match
                          ' the expected string.
                          Tekst = Fm.tx_Opis.Text.Replace(vbCr, "")
                          Fm.tx_Opis.Select(Tekst.IndexOf("Gruby"), 5) : Pogrubiony = Fm.tx_Opis.SelectionFont.Bold
                          Fm.tx_Opis.Select(Tekst.IndexOf("czerwony"), 8) : Czerwony = Fm.tx_Opis.SelectionColor
                          Fm.tx_Opis.Select(Tekst.IndexOf("zielony"), 7) : Zielony = Fm.tx_Opis.SelectionColor
                          Fm.tx_Opis.Select(Tekst.IndexOf("kursywa"), 7) : Kursywa = Fm.tx_Opis.SelectionFont.Italic
                          Status = Fm.ss_lbStatus.Text : Procent = Fm.ss_pg1.Value
                      End Sub)
            Assert.Equal("Pierwsza linia" & vbLf & "Gruby zwykly" & vbLf & "czerwony zielony kursywa", Tekst.TrimEnd())
            Assert.True(Pogrubiony) : Assert.True(Kursywa)
            Assert.Equal(Color.Red.ToArgb, Czerwony.ToArgb) : Assert.Equal(Color.Green.ToArgb, Zielony.ToArgb)
            Assert.Equal({"Przetwarzanie", "100"}, {Status, Procent.ToString})
            Assert.False(Log.Przerwij)
            ' The interrupt button sets the Przerwij flag read by the caller.
            Fm.Invoke(Sub() Fm.bt_przerwij.PerformClick())
            Assert.True(Log.Przerwij)
            Fm.Invoke(Sub() Fm.KopiujDoSchowkaToolStripMenuItem.PerformClick())
            Assert.Same(Fm.Result_Context_Menu_Strip, Fm.tx_Opis.ContextMenuStrip)
            Assert.StartsWith("Pierwsza linia", Clipboard.GetText())
            ' LogPrzyciski switches to the finished state: close is shown and interrupt is hidden.
            Log.LogPrzyciski()
            Dim Zamknij As Boolean, Przerwij As Boolean = True
            Fm.Invoke(Sub()
                          Zamknij = Fm.bt_zamknij.Visible : Przerwij = Fm.bt_przerwij.Visible
                      End Sub)
            Assert.True(Zamknij) : Assert.False(Przerwij)
            ' The click is queued with BeginInvoke, so it runs on the window's thread while this
            ' thread waits in CzekajNaZamkniecieLoguPrzyciski.
            Fm.BeginInvoke(Sub() Fm.bt_zamknij.PerformClick())
            Log.CzekajNaZamkniecieLoguPrzyciski()
            Assert.False(Log.ProgressWork)
        End Using
    End Sub

    <Fact>
    Public Sub ProgresInfoBar_OpisProcentIZamkniecie()
        ' A fixed position and size make the expected centred StartPoint computable.
        Using Okno As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .Size = New Size(600, 400)}
            Okno.Show()
            Dim Pasek As New ProgresInfoBar
            Pasek.PgStart(True, True, Okno, "Start")
            Dim Fm As ProgresInfoBar_fm = CType(Pole(Pasek, "Lffm"), ProgresInfoBar_fm)
            ' The bar window appears asynchronously, so the test waits up to 10 s for its handle
            ' and visibility.
            Assert.True(Poczekaj(Function() Fm.IsHandleCreated AndAlso Fm.Visible))
            Pasek.ProgressInfo("Krok 1")
            Pasek.ProgressPercent(40)
            Dim Opis As String = "", Procent As Integer
            Fm.Invoke(Sub()
                          Opis = Fm.lb_info.Text : Procent = Fm.pg_info.Value
                      End Sub)
            Assert.Equal({"Krok 1", "40"}, {Opis, Procent.ToString})
            ' StartPoint centres the bar on Okno. A 300 by 100 bar gives (100 + (600 - 300) \ 2,
            ' 100 + (400 - 100) \ 2) = (250, 250).
            Assert.Equal(New Point(100 + (600 - Fm.Width) \ 2, 100 + (400 - Fm.Height) \ 2), Fm.StartPoint)
            Pasek.PgStop()
            ' PgStop also finishes asynchronously, so ProgressWork is polled.
            Assert.True(Poczekaj(Function() Not Pasek.ProgressWork))
        End Using
    End Sub

    ''' <summary>
    ''' Haslo sets GTUserHaslo, the operator password, so tests can pass a wrong one. The SQL
    ''' credentials stay correct.
    ''' </summary>
    Private Function BazaSfery(Optional Haslo As String = "Haslo2") As StructBazaSQL_NonCOM
        Dim Baza As New StructBazaSQL_NonCOM With {.SqlSrv = SerwerSql, .SqlBaza = "melratra", .SqlLogin = "melratra", .SqlHaslo = "Melratra1", .GTUserId = 2,
            .GTUserNazwiskoImie = "Kowalski Jan", .GTUserHaslo = Haslo, .SqlConn = NowePolaczenie()}
        ' The connection is opened here, so SferaStart receives an open connection.
        Baza.SqlConn.Open()
        Return Baza
    End Function

    <Fact>
    Public Sub SferaGT_ModulyOperatorMagazynMenedzeryIZamkniecie()
        Dim Baza = BazaSfery()
        Dim Sfera As New GT_SferaGT
        Assert.True(Sfera.SferaStart(Baza, ProduktEnum.gtaProduktSubiekt, Nothing, False))
        Assert.Equal({"2", "False", ""}, {Sfera.OperatorId.ToString, Sfera.CzyNavireo.ToString, Sfera.OstatniKomunikatBledu})
        ' UstawMagazyn(0) fails and leaves the warehouse chosen before it.
        Assert.True(Sfera.UstawMagazyn(2)) : Assert.False(Sfera.UstawMagazyn(0))
        Assert.Equal(2, Sfera.MagazynId)
        Assert.False(Sfera.oMELRATRA.Okno.Widoczne)
        Sfera.SetActiveWindowsSfera(True) : Assert.True(Sfera.oMELRATRA.Okno.Widoczne)
        Sfera.SetActiveWindowsSfera(False) : Assert.False(Sfera.oMELRATRA.Okno.Widoczne)
        Sfera.SferaAppActivate()
        ' menedżery, które GT_SferaGT wydaje dla każdego modułu: Kh, Tw, Dok, Fin, WycBank, Drk
        Dim Oczekiwane As New Dictionary(Of ProduktEnum, String) From {{ProduktEnum.gtaProduktSubiekt, "111110"}, {ProduktEnum.gtaProduktRewizor, "100111"},
            {ProduktEnum.gtaProduktGestor, "110000"}, {ProduktEnum.gtaProduktGratyfikant, "000000"}}
        For Each o In Oczekiwane
            Dim s As New GT_SferaGT
            Assert.True(s.SferaStart(Baza, o.Key, Nothing, False, False))
            Assert.Equal(o.Key, s.RodzajProgramu)
            Assert.Equal(2, s.OperatorId)
            Assert.Equal(o.Value, String.Concat({s.KhManager(), s.TwManager(), s.DokManager(), s.FinManager(), s.WycBankManager(), s.DkrManager()}.Select(Function(m) If(m Is Nothing, "0", "1"))))
            ' Only gtaProduktSubiekt can set a warehouse.
            Assert.Equal(o.Key = ProduktEnum.gtaProduktSubiekt, s.UstawMagazyn(1))
        Next
        ' The same Baza was reused for every start above, and ZamknijSfera closes its connection.
        Sfera.ZamknijSfera()
        Assert.Equal(ConnectionState.Closed, Baza.SqlConn.State)
    End Sub

    <Fact>
    Public Sub SferaGT_NieznanyOperatorBrakDanychINavireo()
        Dim Sfera As New GT_SferaGT
        ' A wrong operator password fails with a dialog and leaves oGT as Nothing.
        Assert.Equal({"Nie wybrano podmiotu mającego uruchomioną Sferę GT"}, ZKomunikatami(Sub() Assert.False(Sfera.SferaStart(BazaSfery("zle"), ProduktEnum.gtaProduktSubiekt, Nothing))).ToArray())
        Assert.Null(Sfera.oGT)
        Dim Bez = BazaSfery() : Bez.GTUserId = 0
        ' The calls below take False as the fourth argument and run outside ZKomunikatami. The
        ' test expects them to report through OstatniKomunikatBledu rather than a dialog.
        Assert.False(Sfera.SferaStart(Bez, ProduktEnum.gtaProduktSubiekt, Nothing, False))
        Assert.Equal("Brak wymaganych danych do uruchomienia Sfery", Sfera.OstatniKomunikatBledu)
        Dim Nav = BazaSfery() : Nav.Navireo = True
        ' With Navireo set, SferaStart needs GTUserHasloOdkodowaneOK and the decoded password. A
        ' wrong decoded password fails with the operator error, and the correct one succeeds on
        ' the same GT_SferaGT object.
        Assert.False(Sfera.SferaStart(Nav, ProduktEnum.gtaProduktSubiekt, Nothing, False))
        Assert.Equal("Błądu uruchamiania Sfery Naviero. Brak odkodowanego hasła", Sfera.OstatniKomunikatBledu)
        Nav.GTUserHasloOdkodowaneOK = True : Nav.GTUserHasloOdkodowane = "zle"
        Assert.False(Sfera.SferaStart(Nav, ProduktEnum.gtaProduktSubiekt, Nothing, False))
        Assert.StartsWith("Błąd Sfery uruchamiania Insert. Opis błędu: " & NewLine() & "Nieprawidłowy operator", Sfera.OstatniKomunikatBledu)
        Nav.GTUserHasloOdkodowane = "Haslo2"
        Assert.True(Sfera.SferaStart(Nav, ProduktEnum.gtaProduktSubiekt, Nothing, False))
        Assert.True(Sfera.CzyNavireo)
        Assert.Equal(2, Sfera.OperatorId)
        Assert.True(Sfera.UstawMagazyn(1)) : Assert.Equal(1, Sfera.MagazynId)
        Assert.NotNull(Sfera.DkrManager()) : Assert.NotNull(Sfera.DokManager())
        Sfera.SetActiveWindowsSfera(True) : Assert.True(Sfera.oNav.Okno.Widoczne)
        ' ZamknijSfera(False) hides the window but leaves the struct's connection open, unlike the
        ' call without arguments.
        Sfera.ZamknijSfera(False)
        Assert.False(Sfera.oNav.Okno.Widoczne)
        Assert.Equal(ConnectionState.Open, Nav.SqlConn.State)
    End Sub
End Class
