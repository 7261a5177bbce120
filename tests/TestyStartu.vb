' Start programu (Form1), lista dokumentów GT_DokList tak, jak łączy je program, i uruchamianie
' programu przez wtyczkę (KompletacjaMELRATRAClass.Wykonaj tak, jak woła ją gospodarz).
Imports KompletacjaMELRATRA
Imports KompletacjaMELRATRA_COM

''' <summary>
''' Exercises the program's startup path and its document-picking dialog against a test SQL
''' database. Argument builds the single startup parameter: each value is followed by Chr(254), the
''' whole string is hex-encoded with Str2Hex, and a fixed marker is appended. DobryArgument fills
''' that parameter with values the database accepts, so each failure case changes only one piece.
''' The list tests drive GT_DokList through its private key and mouse handlers via reflection. They
''' read its internal DataTable through Pole and check which rows remain in the DefaultView after
''' each filter. Both list tests first store 7 through GT_DokList.SetRegData("DokWybrOkr") so the
''' dialog opens with a known period.
''' </summary>
Public Class TestyStartu

    Private Shared Function Argument(ParamArray Wartosci() As String) As String
        ' Values are joined with a trailing Chr(254) each, so Argument("1", "2") encodes "1þ2þ"
        ' before the marker is added; the failure test relies on such a two-field argument being
        ' rejected.
        Return Str2Hex(String.Concat(Wartosci.Select(Function(w) w & Chr(254)))) & "TzG3"
    End Function

    Private Shared Function DobryArgument(Optional Magazyn As String = "2", Optional HasloSql As String = "Melratra1") As String
        ' Nine fields in order: warehouse, 2, operator name, operator password, 0, database name,
        ' SerwerSql, database name again, and the SQL password passed through PassCode; the
        ' startup test shows the warehouse ending up in MagazynId and the encoded password coming
        ' back as Polaczenie.SqlHaslo.
        Return Argument(Magazyn, "2", "Kowalski Jan", "Haslo2", "0", "melratra", SerwerSql, "melratra", PassCode(HasloSql))
    End Function

    <Fact>
    Public Sub Start_OtwieraBazeMagazynyUstawieniaISfere()
        ' The configuration is written before Start, so the later check on Form1.konf can only
        ' pass if Start reads these saved values back.
        Call New KompletacjaMELRATRA.Form1.Konfiguracja With {.VInt1 = 3, .VBool5 = True}.WriteConfig(Nothing, Nothing)
        Dim Okno As New KompletacjaMELRATRA.Form1
        Assert.True(Okno.Start({DobryArgument()}))
        Assert.Equal(ConnectionState.Open, Okno.Polaczenie.SqlConn.State)
        Assert.Equal({"Kompletacja - melratra", "Kowalski Jan", "Haslo2", "Melratra1", SerwerSql}, {Okno.Text, Okno.Polaczenie.GTUserNazwiskoImie, Okno.Polaczenie.GTUserHaslo, Okno.Polaczenie.SqlHaslo, Okno.Polaczenie.SqlSrv})
        Assert.Equal({"MAG", "SUR"}, KompletacjaMELRATRA.Form1.DTMagazyny.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("mag_symbol"))).ToArray())
        ' CInt(True) is -1 in VB, so multiplying by -1 turns the flag into 1 for the comparison.
        Assert.Equal({3, 1}, {KompletacjaMELRATRA.Form1.konf.VInt1, CInt(KompletacjaMELRATRA.Form1.konf.VBool5) * -1})
        Assert.Equal({2, 2, 2}, {Okno.MagazynId, Okno.Sfera.OperatorId, Okno.Sfera.MagazynId})
        ' Showing and then closing the window must also close the SQL connection, which is checked
        ' next.
        Okno.Show() : Okno.Close()
        Assert.Equal(ConnectionState.Closed, Okno.Polaczenie.SqlConn.State)
    End Sub

    <Fact>
    Public Sub Start_BledneArgumentyPolaczenieOperatorILicencjaKonczaProgram()
        ' The rejected arguments are: no argument at all, the marker alone, two fields instead of
        ' nine, a good argument with its marker removed, and nine fields whose warehouse field is
        ' "x"; each must give the same message.
        For Each Zly As String() In {New String() {}, New String() {"XYZTzG3"}, New String() {Argument("1", "2")}, New String() {DobryArgument().Replace("TzG3", "")}, New String() {Argument("x", "2", "a", "b", "0", "c", "d", "e", "f")}}
            ' Wynik starts True, so the Assert.False below proves that Start really ran and
            ' returned False.
            Dim Wynik As Boolean = True
            Assert.Equal({"Błędny parametr uruchomienia programu"}, ZKomunikatami(Sub() Wynik = New KompletacjaMELRATRA.Form1().Start(Zly)).ToArray())
            Assert.False(Wynik)
        Next
        ' Only the SQL password is wrong, so the argument still parses and the failure appears as
        ' a connection error naming the database.
        Assert.Equal({"Błąd otwarcia połączenia z wybraną bazą danych: melratra"}, ZKomunikatami(Sub() Assert.False(New KompletacjaMELRATRA.Form1().Start({DobryArgument(HasloSql:="zle")}))).ToArray())
        ' Same as the good argument except for the operator name, which makes Start report the
        ' Sfera GT message instead.
        Dim Obcy As String = Argument("2", "2", "Nowak Jan", "Haslo2", "0", "melratra", SerwerSql, "melratra", PassCode("Melratra1"))
        Assert.Equal({"Nie wybrano podmiotu mającego uruchomioną Sferę GT"}, ZKomunikatami(Sub() Assert.False(New KompletacjaMELRATRA.Form1().Start({Obcy}))).ToArray())
        ' plik licencji obok programu, który nie jest licencją tego programu
        Dim Licencja As String = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(Environment.GetCommandLineArgs()(0))), "license.lic")
        ' The Finally block removes the file even when the assertion fails, so later tests that
        ' call Start with DobryArgument do not see it.
        IO.File.WriteAllText(Licencja, "obca licencja")
        Try
            Assert.Equal({"Błędny plik licencji lub nie od tego programu !"}, ZKomunikatami(Sub() Assert.False(New KompletacjaMELRATRA.Form1().Start({DobryArgument()}))).ToArray())
        Finally
            IO.File.Delete(Licencja)
        End Try
    End Sub

    Private Shared Function Dokumenty(f As GT_DokList) As String()
        ' Reads rows through DefaultView, so the result follows the dialog's current filter and
        ' sort order rather than every loaded row.
        Dim Dt As DataTable = CType(Pole(f, "DtDok"), DataTable)
        Return Dt.DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("Dokum"))).ToArray()
    End Function

    Private Shared Sub Klawisz(f As GT_DokList, Klucz As Keys)
        ' Calls the private GT_DokList_KeyDown handler directly with a null sender, so key
        ' handling is tested without keyboard focus.
        f.GetType.GetMethod("GT_DokList_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(Klucz)})
    End Sub

    Private Shared Function Zaznaczone(f As GT_DokList) As String()
        ' DataTable.Select works on the whole table, not on the view, so checked rows hidden by a
        ' filter still count.
        Return CType(Pole(f, "DtDok"), DataTable).Select("Zaznacz=1").Select(Function(r) CStr(r("Dokum"))).ToArray()
    End Function

    <Fact>
    Public Sub ListaDokumentow_FiltryWyszukiwanieZaznaczanieIWynikWLogu()
        ' Fixes the remembered period before the dialog opens, so the initial document set is
        ' predictable.
        GT_DokList.SetRegData("DokWybrOkr", 7)
        Dim Okno As New KompletacjaMELRATRA.Form1
        ' Warehouse -1 keeps the list from being narrowed to one warehouse until WybierzMagazyn(2)
        ' is called below.
        Assert.True(Okno.Start({DobryArgument(Magazyn:="-1")}))
        Dim Sprawdzono As Boolean = False, Log As String = ""
        ' The second lambda inspects open GT_DokList forms; Sprawdzono limits the checks to the
        ' first visible one and is asserted afterwards, so the test fails if no dialog appeared.
        ZKomunikatami(Sub() Okno.PokazDokumenty({2, 21, 16}),
            Sub()
                For Each f As GT_DokList In Application.OpenForms.OfType(Of GT_DokList).ToList()
                    If Sprawdzono OrElse Not f.Visible Then Continue For
                    Sprawdzono = True
                    Assert.Equal({"FS 1/2026", "PA 1/2026", "ZK 1/2026", "FS 3/2026", "FSd 2/2026", "PAf 2/2026", "FSzal 1/2026", "ZK 2/2026", "ZK 3/2026", "ZKzal 4/2026", "ZK 5/2026"}, Dokumenty(f))
                    Assert.Matches("^Ilość dokumentów:\s+11$", f.lb_IloscDok.Text)
                    Assert.Equal({True, False, False, True, "Dokumument"}, {f.dgv_dok.Columns("Dokum").Visible, f.dgv_dok.Columns("dok_id").Visible, f.dgv_dok.Columns("Rez").Visible, f.dgv_dok.Columns("Zaznacz").Visible, CObj(f.dgv_dok.Columns("Dokum").HeaderText)})
                    Assert.Equal(100D, CDec(CType(Pole(f, "DtDok"), DataTable).Select("Dokum='FS 3/2026'")(0)("WartN")))
                    ' Uklad captures the visible column names and widths in display order, so the
                    ' layout after later refreshes can be compared with the first load.
                    Dim Uklad As Func(Of String) = Function() String.Join(",", f.dgv_dok.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) c.Name & ":" & c.Width))
                    Dim PierwszyUklad As String = Uklad()
                    ' pusta komórka obrazka (PA bez statusu) nie jest pokazywana jako brakujący obraz
                    Assert.NotNull(f.dgv_dok.Rows(1).Cells("Status").FormattedValue)
                    ' magazyn, typ dokumentu (z przeładowaniem flag), flaga, kategoria
                    Dim Mag As GT_WyborMagazynu = CType(Pole(f, "CmbM_Mag"), GT_WyborMagazynu)
                    ' Warehouse 2 leaves three documents; -1 afterwards brings all 11 back.
                    Mag.WybierzMagazyn(2)
                    Assert.Equal({"FS 3/2026", "FSzal 1/2026", "ZK 3/2026"}, Dokumenty(f))
                    Mag.WybierzMagazyn(-1)
                    Dim Typ As Wybor_Opcji = CType(Pole(f, "opc_TypDok"), Wybor_Opcji)
                    ' After ZaznaczID(21 * 65536) and an F5 reload only PA 1/2026 remains, and the
                    ' flag table is reloaded to the PA flag alone.
                    Typ.ZaznaczID(21 * 65536, True) : Klawisz(f, Keys.F5)
                    Assert.Equal({"PA 1/2026"}, Dokumenty(f))
                    Assert.Equal({"(PA) Kasa 1"}, CType(Pole(f, "DtFlagi"), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("flg_Text"))).ToArray())
                    ' -1 clears the type choice, so the next F5 restores all 11 documents.
                    Typ.ZaznaczID(-1, True) : Klawisz(f, Keys.F5)
                    Assert.Equal(11, Dokumenty(f).Length)
                    Dim Flaga As ComboMenuBox = CType(Pole(f, "cmbM_Flaga"), ComboMenuBox)
                    ' Flag option 1 matches only FS 1/2026, while WybierzBrak keeps 8 documents,
                    ' so 3 of the 11 carry some flag; WybierzDowolny removes the filter.
                    Assert.True(Flaga.WybierzOpcjeID(1))
                    Assert.Equal({"FS 1/2026"}, Dokumenty(f))
                    Flaga.WybierzBrak()
                    Assert.Equal(8, Dokumenty(f).Length)
                    Flaga.WybierzDowolny()
                    Dim Kat As ComboMenuBox = CType(Pole(f, "cmbM_Kat"), ComboMenuBox)
                    Kat.WybierzOpcjeID(1)
                    ' Category 1 gives three documents and "no category" gives six; 3 + 6 = 9, so
                    ' two of the 11 belong to some other category.
                    Assert.Equal({"FS 1/2026", "ZK 1/2026", "FS 3/2026"}, Dokumenty(f))
                    Kat.WybierzBrak()
                    Assert.Equal({"PA 1/2026", "FSzal 1/2026", "ZK 2/2026", "ZK 3/2026", "ZKzal 4/2026", "ZK 5/2026"}, Dokumenty(f))
                    Kat.WybierzDowolny()
                    ' po odświeżeniu kolumny i szerokości jak przy pierwszym wczytaniu, Zaznacz pod indeksem 0
                    Assert.Equal({"Zaznacz", PierwszyUklad}, {f.dgv_dok.Columns(0).Name, Uklad()})
                    ' F8: wyszukiwanie tekstu, zaznaczanie widocznych, odwracanie, przełączanie wybranych
                    Klawisz(f, Keys.F8)
                    Assert.True(f.PanelF8.Visible)
                    ' Searching "alfa" narrows the view to four documents; "select all" then
                    ' checks only those four, which stay checked after the panel closes and all 11
                    ' rows return.
                    f.tx_F8.Text = "alfa" : f.bt_F8_OK.PerformClick()
                    Assert.Equal({"FS 1/2026", "ZK 1/2026", "ZKzal 4/2026", "ZK 5/2026"}, Dokumenty(f))
                    f.ZaznaczWszystkieToolStripMenuItem.PerformClick()
                    f.bt_F8_Zamknij.PerformClick()
                    Assert.False(f.PanelF8.Visible)
                    Assert.Equal(11, Dokumenty(f).Length)
                    Assert.Equal(4, Zaznaczone(f).Length)
                    ' Inverting the checks on all 11 rows with 4 checked leaves 11 - 4 = 7.
                    f.OdwrocZaznacznieToolStripMenuItem.PerformClick()
                    Assert.Equal(7, Zaznaczone(f).Length)
                    f.OdznaczWszystkieToolStripMenuItem.PerformClick()
                    Assert.Empty(Zaznaczone(f))
                    f.dgv_dok.ClearSelection()
                    ' With only grid rows 1 and 2 selected, "choose selected" checks exactly PA
                    ' 1/2026 and ZK 1/2026, the documents at those positions in the unfiltered
                    ' view.
                    f.dgv_dok.Rows(1).Selected = True : f.dgv_dok.Rows(2).Selected = True
                    f.WybierzZaznaczoneToolStripMenuItem.PerformClick()
                    Assert.Equal({"PA 1/2026", "ZK 1/2026"}, Zaznaczone(f))
                    ' podwójne kliknięcie i kliknięcie w kolumnę wyboru przełączają wybrane wiersze
                    Dim Mysz As New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)
                    ' A double click on row 1 toggles the selected rows off; a click in column 0
                    ' (Zaznacz) toggles them back on.
                    f.GetType.GetMethod("dgv_dok_DblClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, New DataGridViewCellMouseEventArgs(5, 1, 0, 0, Mysz)})
                    Assert.Empty(Zaznaczone(f))
                    f.GetType.GetMethod("dgv_dok_CellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, New DataGridViewCellMouseEventArgs(0, 1, 0, 0, Mysz)})
                    Assert.Equal({"PA 1/2026", "ZK 1/2026"}, Zaznaczone(f))
                    ' OK closes the dialog with the two checked documents, and the resulting log
                    ' window is inspected below.
                    f.bt_Ok.PerformClick()
                Next
            End Sub)
        Assert.True(Sprawdzono)
        Dim Fm As LogResult_fm = Application.OpenForms.OfType(Of LogResult_fm).Single()
        Dim Zamknij As Boolean
        ' The controls of Fm are read through Invoke, which runs on the thread owning the form;
        ' BeginInvoke then posts the close without blocking the test.
        Fm.Invoke(Sub()
                      Log = Fm.tx_Opis.Text : Zamknij = Fm.bt_zamknij.Visible
                  End Sub)
        Assert.True(Zamknij)
        Fm.BeginInvoke(Sub() Fm.bt_zamknij.PerformClick())
        ' Each log line holds the number, the issue date and the warehouse symbol separated by
        ' three spaces, followed by a total line; CR characters are removed so the split works on
        ' LF alone.
        Assert.Equal({"PA 1/2026   " & dt2str(Today.AddDays(-1)) & "   MAG", "ZK 1/2026   " & dt2str(Today.AddDays(-2)) & "   MAG", "Ilość dokumentów: 2"}, Log.Replace(vbCr, "").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Okno.Close()
    End Sub

    <Fact>
    Public Sub ListaZamowien_StatusRezerwacjaEnterAnulujIZapamietanyOkres()
        GT_DokList.SetRegData("DokWybrOkr", 7)
        Using Okno As New Form, Con = NowePolaczenie()
            Dim Wynik As List(Of GT_DokList.StrDokResult) = Nothing
            ' Only type 16 is listed, with the last argument False; the Status and Rezerwacja
            ' filters and the Rez column must be visible for this list.
            ZKomunikatami(Sub() Wynik = GT_DokList.GTDokListInit(Okno, Con, {16}, GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy, False),
                NaOknie(Of GT_DokList)(Sub(f)
                                           If Not f.Visible Then Exit Sub
                                           Assert.True(f.lk_Status.Visible And f.lk_Rezerwacja.Visible And f.dgv_dok.Columns("Rez").Visible)
                                           Dim Status As ComboMenuBox = CType(Pole(f, "cmbM_Status"), ComboMenuBox)
                                           Dim Oczekiwane As String() = {"ZK 1/2026", "ZK 2/2026", "ZK 3/2026", "ZK 1/2026,ZK 2/2026", "ZKzal 4/2026", "ZK 5/2026"}
                                           ' Each status option 1 to 6 leaves a different subset;
                                           ' option 4 is the only one leaving two documents.
                                           For Opcja As Integer = 1 To 6
                                               Assert.True(Status.WybierzOpcjeID(Opcja))
                                               Assert.Equal(Oczekiwane(Opcja - 1), String.Join(",", Dokumenty(f)))
                                           Next
                                           Status.WybierzDowolny()
                                           Dim Rezerwacja As ComboMenuBox = CType(Pole(f, "cmbM_Rezerwacja"), ComboMenuBox)
                                           ' Reservation option 1 keeps only ZK 1/2026, shown with
                                           ' "R" in Rez; option 2 keeps the other four.
                                           Rezerwacja.WybierzOpcjeID(1)
                                           Assert.Equal({"ZK 1/2026"}, Dokumenty(f))
                                           Assert.Equal("R", f.dgv_dok.Rows(0).Cells("Rez").FormattedValue)
                                           Rezerwacja.WybierzOpcjeID(2)
                                           Assert.Equal({"ZK 2/2026", "ZK 3/2026", "ZKzal 4/2026", "ZK 5/2026"}, Dokumenty(f))
                                           Rezerwacja.WybierzDowolny()
                                           ' Switching to the last 60 days is what leaves 11 in
                                           ' DokWybrOkr, asserted after the dialog closes.
                                           CType(Pole(f, "CmbM_Okres"), GT_WyborDaty).ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie60Dni)
                                           f.dgv_dok.CurrentCell = f.dgv_dok.Rows(1).Cells("Data")
                                           ' Enter on row 1 confirms that row alone, giving the
                                           ' single result ZK 2/2026 checked below.
                                           f.GetType.GetMethod("dgv_dok_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, New KeyEventArgs(Keys.Enter)})
                                       End Sub))
            Assert.Equal(1, Wynik.Count)
            ' The result fields are compared as strings, including a DataWyst six days before
            ' today taken from the test data.
            Assert.Equal({"8", "16", "0", "ZK 2/2026", "2", "2", "-1", "1", Today.AddDays(-6).ToString}, {Wynik(0).DokId.ToString, Wynik(0).DokTyp.ToString, Wynik(0).DokPodTyp.ToString, Wynik(0).NrPelny,
                         Wynik(0).Nr.ToString, Wynik(0).PlatnikId.ToString, Wynik(0).OdbiorcaId.ToString, Wynik(0).MagId.ToString, Wynik(0).DataWyst.ToString})
            Assert.Equal(11, GT_DokList.GetRegData("DokWybrOkr"))
            ' następne otwarcie: okres 60 dni, Anuluj zwraca pustą listę
            Dim Liczba As Integer = 0
            ' The second opening lists type 2 over the remembered 60-day period and shows five
            ' documents; Anuluj after "select all" must still return an empty list.
            ZKomunikatami(Sub() Wynik = GT_DokList.GTDokListInit(Okno, Con, {2}, GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy),
                NaOknie(Of GT_DokList)(Sub(f)
                                           If Not f.Visible Then Exit Sub
                                           Liczba = Dokumenty(f).Length
                                           f.ZaznaczWszystkieToolStripMenuItem.PerformClick()
                                           f.bt_Anuluj.PerformClick()
                                       End Sub))
            Assert.Equal(5, Liczba)
            Assert.Empty(Wynik)
        End Using
    End Sub
End Class
