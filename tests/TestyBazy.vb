' Zadania bazodanowe biblioteki KompletacjaMELRATRACOM przez zastępstwo SQL Server (stubs/start.sh musi działać).
Imports System.Data.SqlClient
Imports KompletacjaMELRATRA_COM

''' <summary>
''' Runs the database helpers of KompletacjaMELRATRA_COM against the melratra database reached
''' through NowePolaczenie. The tests share that database and change it: they insert dok__Dokument
''' rows, leave kat_Typ of category 3 at 7, and briefly alter pd_Blokada. Expected values therefore
''' assume the database is in its prepared state.
''' </summary>
Public Class TestyBazy

    <Fact>
    Public Sub Sql_SelectWartoscIExecZParametrami()
        ' Con is never opened in this test, so each sql_ helper is expected to open the closed
        ' connection itself.
        Using Con As SqlConnection = NowePolaczenie()
            Dim Tabela As New DataTable, Wartosc As Object = Nothing
            Assert.True(sql_Select(Con, True, Tabela, "SELECT mag_Id, mag_Symbol FROM dbo.sl_Magazyn WHERE mag_Id=@id", SqlParams:={New SqlParameter("@id", 2)}))
            Assert.Equal("SUR", Tabela.Rows(0)("mag_Symbol"))
            ' The value is read from the column named by the last argument ("Ile"). CLng makes the
            ' comparison independent of the boxed numeric type the provider returns.
            Assert.True(sql_Select_Value(Con, True, Wartosc, "SELECT COUNT(*) AS Ile FROM dbo.sl_Magazyn", "Ile"))
            Assert.Equal(2L, CLng(Wartosc))
            ' This is the array form. It mixes a Nothing entry and a single space with two real
            ' statements, and the call must still return True. One SqlParams array is passed for
            ' the whole batch, although only the last statement refers to @typ.
            Assert.True(sql_Exec(Con, True, {"UPDATE dbo.sl_Kategoria SET kat_Nazwa='Zakupy2' WHERE kat_Id=3", Nothing, " ", "UPDATE dbo.sl_Kategoria SET kat_Typ=@typ WHERE kat_Id=3"}, SqlParams:={New SqlParameter("@typ", 7)}))
            ' Restores the category name changed above, so the read below sees "Zakupy". kat_Typ
            ' is not restored and stays 7.
            Assert.True(sql_Exec(Con, True, "UPDATE dbo.sl_Kategoria SET kat_Nazwa=@n WHERE kat_Id=3", SqlParams:={New SqlParameter("@n", "Zakupy")}))
            Assert.True(sql_Select(Con, True, Tabela, "SELECT kat_Nazwa, kat_Typ FROM dbo.sl_Kategoria WHERE kat_Id=3"))
            ' Both cells pass through CStr, so the integer column is compared as the text "7".
            Assert.Equal({"Zakupy", "7"}, {CStr(Tabela.Rows(0)(0)), CStr(Tabela.Rows(0)(1))})
            ' This call is not wrapped in ZKomunikatami, so the test relies on the False flag
            ' keeping the error dialog away. A modal box here would block the test.
            Assert.False(sql_Exec(Con, False, "UPDATE nic"))
            Dim Wynik As Boolean = True
            ' With True, the failing query shows a dialog whose text starts with the caller's last
            ' argument. ZKomunikatami closes that dialog and returns its text, and the first entry
            ' is checked.
            Assert.StartsWith("Błąd odczytu", ZKomunikatami(Sub() Wynik = sql_Select(Con, True, Tabela, "SELECT * FROM dbo.brak_tabeli", "Błąd odczytu"))(0))
            Assert.False(Wynik)
            ' A Nothing connection gives False without any dialog, because the call runs outside
            ' ZKomunikatami.
            Assert.False(sql_Select(Nothing, True, Tabela, "SELECT 1"))
        End Using
    End Sub

    <Fact>
    Public Sub UstawSQL_ObaRodzajeIBledneHaslo()
        Dim Con As SqlConnection = NowePolaczenie()
        ' The SqlConnection overload opens the connection it is given.
        Assert.True(UstawSQL(Con))
        Assert.Equal(ConnectionState.Open, Con.State)
        ' The struct overload builds its connection from SqlSrv, SqlBaza, SqlLogin and SqlHaslo.
        ' When a form is passed, it sets the form's caption to the title, " - " and
        ' GTNazwaPodmiotu.
        Dim Baza As New StructBazaSQL_NonCOM With {.SqlSrv = SerwerSql, .SqlBaza = "melratra", .SqlLogin = "melratra", .SqlHaslo = "Melratra1", .GTNazwaPodmiotu = "Firma"}
        Using Okno As New Form
            Assert.True(UstawSQL(Baza, "Kompletacja", Okno))
            Assert.Equal("Kompletacja - Firma", Okno.Text)
        End Using
        Assert.Equal(ConnectionState.Open, Baza.SqlConn.State)
        ' The old connection is kept to show that a second UstawSQL on the same struct closes it,
        ' even when the new attempt fails on the bad password.
        Dim Stare As SqlConnection = Baza.SqlConn
        Baza.SqlHaslo = "zle"
        Dim Wynik As Boolean = True
        Assert.Equal("Błąd otwarcia połączenia z wybraną bazą danych: melratra", ZKomunikatami(Sub() Wynik = UstawSQL(Baza))(0))
        Assert.False(Wynik)
        Assert.Equal(ConnectionState.Closed, Stare.State)
        Dim Zle As SqlConnection = NowePolaczenie("zle")
        ' A wrong password on the plain connection overload must also raise at least one dialog;
        ' its exact text is not pinned.
        Assert.NotEmpty(ZKomunikatami(Sub() Wynik = UstawSQL(Zle)))
        Assert.False(Wynik)
        ' ZamknijSQL must tolerate Nothing as well as closing an open connection.
        ZamknijSQL(Con) : ZamknijSQL(Nothing)
        Assert.Equal(ConnectionState.Closed, Con.State)
    End Sub

    <Fact>
    Public Sub Identyfikatory_InsertIdentityIInsIdent()
        Using Con As SqlConnection = NowePolaczenie()
            Dim Id As Integer
            ' The new identity of dok_Id comes back through the ByRef Id argument. The VALUES form
            ' here uses a parameter.
            Assert.True(sql_Insert_ID_Identity(Con, True, Id, "dok_Id", "INSERT INTO dbo.dok__Dokument (dok_Typ, dok_NrPelny) VALUES (@typ, 'FS 99/2026')", SqlParams:={New SqlParameter("@typ", 2)}))
            Dim Nr As Object = Nothing
            Assert.True(sql_Select_Value(Con, True, Nr, "SELECT dok_NrPelny FROM dbo.dok__Dokument WHERE dok_Id=" & Id, "dok_NrPelny"))
            Assert.Equal("FS 99/2026", Nr)
            Assert.True(Id > 100)
            Dim IdZSelect As Integer
            ' This is a lowercase INSERT ... SELECT with no parameters. It must yield the next
            ' identity, Id + 1, so the helper has to handle both statement shapes.
            Assert.True(sql_Insert_ID_Identity(Con, True, IdZSelect, "dok_Id", "insert into dbo.dok__Dokument (dok_Typ, dok_NrPelny) select 2, 'FS 98/2026'"))
            Assert.Equal(Id + 1, IdZSelect)
            ' tbl_insIdent_max_id hands out consecutive ranges. Reserving 5 on tw__Towar returns
            ' 1, so the next call starts at 6. Reserving 2 on dok__Dokument returns 100, so the
            ' next call starts at 102. Spaces around the table name are ignored.
            Assert.Equal(1, tbl_insIdent_max_id(Con, "tw__Towar", 5))
            Assert.Equal(6, tbl_insIdent_max_id(Con, "tw__Towar", 1))
            Assert.Equal(100, tbl_insIdent_max_id(Con, " dok__Dokument ", 2))
            Assert.Equal(102, tbl_insIdent_max_id(Con, "dok__Dokument", 1))
        End Using
    End Sub

    <Fact>
    Public Sub ListaPol_TabeliIstniejacejIBrakujacej()
        Using Con As SqlConnection = NowePolaczenie()
            ' Unlike the sql_ helpers above, the field-list functions get an already opened
            ' connection.
            Con.Open()
            ' Lists are lowercased before comparing, so only the column names and their order
            ' matter, not their case.
            Assert.Equal("mag_id,mag_symbol,mag_nazwa,mag_opis,mag_glowny,mag_status", sql_ListaPolDoSQLa(Con, "sl_Magazyn").ToLower)
            Assert.Equal("kat_id,kat_nazwa,kat_typ", sql_ListaPolDoSQLaDB(Con, "sl_Kategoria", "melratra").ToLower)
            ' A missing table gives an empty list rather than an exception.
            Assert.Equal("", sql_ListaPolDoSQLa(Con, "brak_tabeli"))
        End Using
    End Sub

    <Fact>
    Public Sub SesjaGT_WierszPodSpidPolaczenia()
        Using Con As SqlConnection = NowePolaczenie()
            ' Two calls on the same connection must leave one pd_Sesja row for its @@SPID, holding
            ' the later user id 3. So each call replaces the row of that session.
            Assert.True(SetInsertGT_pd_Sesja(2, Wspolne_RALSAZA.pdSesjaApplicationId.InsertGT, Con))
            Assert.True(SetInsertGT_pd_Sesja(3, Wspolne_RALSAZA.pdSesjaApplicationId.InsertGT, Con))
            Dim Tabela As New DataTable, Spid As Object = Nothing
            Assert.True(sql_Select_Value(Con, True, Spid, "SELECT @@SPID AS spid", "spid"))
            Assert.True(sql_Select(Con, True, Tabela, "SELECT ss_uid, ss_hid, ss_apid, ss_data_zamkniecia, ss_data_blokady_rach FROM dbo.pd_Sesja WHERE ss_spid=" & Spid.ToString))
            Assert.Equal(1, Tabela.Rows.Count)
            Assert.Equal({"3", Environment.MachineName, "1"}, {Tabela.Rows(0)(0).ToString, Tabela.Rows(0)(1).ToString, Tabela.Rows(0)(2).ToString})
            ' The closing and accounting-lock dates are stored relative to the current day: 30 and
            ' 60 days back.
            Assert.Equal(Today.AddDays(-30), Tabela.Rows(0)("ss_data_zamkniecia"))
            Assert.Equal(Today.AddDays(-60), Tabela.Rows(0)("ss_data_blokady_rach"))
            ' Changing bl_Id makes SetInsertGT_pd_Sesja return False. The value is put back
            ' afterwards, but a failed assertion in between would leave it changed for later
            ' tests.
            Assert.True(sql_Exec(Con, True, "UPDATE dbo.pd_Blokada SET bl_Id=2"))
            Assert.False(SetInsertGT_pd_Sesja(2, Wspolne_RALSAZA.pdSesjaApplicationId.InsertGT, Con))
            Assert.True(sql_Exec(Con, True, "UPDATE dbo.pd_Blokada SET bl_Id=1"))
        End Using
    End Sub

    <Fact>
    Public Sub Slowniki_KazdyRodzajINazwaBezSpacji()
        Using Con As SqlConnection = NowePolaczenie()
            For Each Rodzaj As Wspolne_RALSAZA.EnumSlownikGT In [Enum].GetValues(GetType(Wspolne_RALSAZA.EnumSlownikGT))
                ' Choose picks the name from the kind's position in the list plus 2. For example,
                ' Kategoria is at index 0, giving Choose(2, …) = "hurt". A kind not in the list
                ' gives IndexOf -1, so Choose(1, …) returns the padded default name. Each kind
                ' must still resolve to a positive ID.
                Dim Nazwa As String = Choose(Array.IndexOf({Wspolne_RALSAZA.EnumSlownikGT.Kategoria, Wspolne_RALSAZA.EnumSlownikGT.FormaPlatnosci, Wspolne_RALSAZA.EnumSlownikGT.Personel,
                    Wspolne_RALSAZA.EnumSlownikGT.Panstwo, Wspolne_RALSAZA.EnumSlownikGT.UrzadSkarbowy, Wspolne_RALSAZA.EnumSlownikGT.CenaSprzedazy,
                    Wspolne_RALSAZA.EnumSlownikGT.KodKrajuPochodzeniaIntrastat}, Rodzaj) + 2, " pozycja  TESTOWA ", "hurt", "przelew 14dni", "jan kowalski", "NIEMCY", "urzad skarbowy testowo", "cena hurtowa", "fr")
                Dim Wynik As Wspolne_RALSAZA.SlownikRezultat = PodajGTSlownik(Nazwa, Rodzaj, Con)
                Assert.True(Wynik.ID > 0, Rodzaj.ToString)
            Next
            Dim Osoba = PodajGTSlownik("Kowalski Jan", Wspolne_RALSAZA.EnumSlownikGT.Personel, Con)
            ' The three values are compared as one string array, so a failure shows all of them at
            ' once.
            Assert.Equal({"2", "Kowalski Jan", "True"}, {Osoba.ID.ToString, Osoba.Nazwa, Osoba.AtribBool.ToString})
            Dim Kraj = PodajGTSlownik("Niemcy", Wspolne_RALSAZA.EnumSlownikGT.Panstwo, Con)
            Assert.Equal({"True", "DE", "-1999999999"}, {Kraj.AtribBool.ToString, Kraj.AtribStr, Kraj.AtribInt.ToString})
            Assert.Equal(2, PodajGTSlownik("Przelew 14 dni", Wspolne_RALSAZA.EnumSlownikGT.FormaPlatnosci, Con).AtribInt)
            Assert.Equal(55, PodajGTSlownik("Urzad Skarbowy Testowo", Wspolne_RALSAZA.EnumSlownikGT.UrzadSkarbowy, Con).ID)
            Assert.Equal("FR", PodajGTSlownik("Francja", Wspolne_RALSAZA.EnumSlownikGT.KodKrajuPochodzeniaIntrastat, Con).AtribStr)
            ' An unknown name gives ID -1 and an empty Nazwa, not an exception.
            Dim Brak = PodajGTSlownik("nie ma takiej", Wspolne_RALSAZA.EnumSlownikGT.CechaKh, Con)
            Assert.Equal({"-1", ""}, {Brak.ID.ToString, Brak.Nazwa})
        End Using
    End Sub

    <Fact>
    Public Sub PolaWlasne_ListaWolnePoleICombo()
        Using Con As SqlConnection = NowePolaczenie()
            ' The (brak) entry is added first with IDPola 0. Field -14 does not appear in the
            ' result.
            Dim Lista = ListaPolPolWlasnych(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, {Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, Wspolne_RALSAZA.PolaWlasneTypEnum.Liczba}, -14, "(brak)")
            Assert.Equal({"0:(brak)", "1:Opiekun", "-12:Kolor", "-13:Waga"}, Lista.Select(Function(p) p.IDPola & ":" & p.NazwaPola).ToArray())
            ' Index 2 is the Kolor entry; its select text and sort flag come from the library.
            Assert.Equal("SELECT -1 WHERE 1=1", Lista(2).SelectPola)
            Assert.True(Lista(2).SortSelect)
            ' This single-type overload without a placeholder text returns only the fields, with
            ' no leading (brak) entry.
            Assert.Equal({"Producent", "Kolor", "Rozmiar"}, ListaPolPolWlasnych(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweTowary, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, 1).Select(Function(p) p.NazwaPola).ToArray())
            Assert.Equal("khp_Nazwa2", ZnajdzWolnePoleWlasne(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweKontrahenci, {-14}))
            Assert.Equal("twp_Nazwa4", ZnajdzWolnePoleWlasne(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.StandardoweTowary, {-14}))
            Assert.Equal("pwd_Tekst02", ZnajdzWolnePoleWlasne(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.Tekst, {-14, -15}))
            Assert.Equal("pwd_Kwota01", ZnajdzWolnePoleWlasne(Con, Wspolne_RALSAZA.PolaWlasneTypEnum.Kwota, {-14}))
            Dim Combo As New ComboBox
            ' Selecting IDPola -12 picks index 2, the Kolor item, among the 4 list entries.
            ' Refilling the same combo without an id leaves nothing selected.
            Wspolne_RALSAZA.WypelnijComboBoxPoleWlasne(Combo, Lista, -12)
            Assert.Equal({4, 2}, {Combo.Items.Count, Combo.SelectedIndex})
            Wspolne_RALSAZA.WypelnijComboBoxPoleWlasne(Combo, Lista)
            Assert.Equal(-1, Combo.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub Nip_ZEwidencjiIZLicencjiBiura()
        Using Con As SqlConnection = NowePolaczenie()
            ' The value may hold several numbers separated by a comma and written with dashes.
            Assert.True(SprawdzNip(Con, "111-111-11-11, 1234563218"))
            Assert.False(SprawdzNip(Con, "5260001246"))
            ' The optional True makes the check use another source; dashes are accepted there too.
            ' A one-digit value gives False.
            Assert.True(SprawdzNip(Con, "123-456-32-18", True))
            Assert.False(SprawdzNip(Con, "1"))
        End Using
    End Sub

    <Fact>
    Public Sub LicencjeSfery_KomputeryZSesji()
        ' This second connection stays open for the whole check, because the report is built from
        ' sessions that exist while it is connected.
        Using Sfera As New SqlConnection("server=" & SerwerSql & ";uid=melratra;pwd=Melratra1;database=melratra;Workstation ID=ABCDEFGHIJKLMNOPQRSTUVWXYZ@KOMPUTER7#1234567890%31")
            Sfera.Open()
            Using Con As SqlConnection = NowePolaczenie()
                Dim Wynik As String = lic_Sfera_MELRATRA_Wykorzystane(Con, "melratra")
                Assert.StartsWith("Licencje sfery wykorzystane na komputerach: ", Wynik)
                ' The computer name must be followed by a line break in the report. Asking about
                ' another database leaves that computer out, so the report is filtered by database
                ' name.
                Assert.Contains("KOMPUTER7" & NewLine(), Wynik)
                Assert.DoesNotContain("KOMPUTER7", lic_Sfera_MELRATRA_Wykorzystane(Con, "inna_baza"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub GTConnection_UzytkownikWersjaIBledy()
        ' GTConnection fills the struct from the host's open connection and operator identifier.
        ' GTWersja is the middle part of the version text: "1.47.2" gives 47.
        Dim s As GT_COM.StructBazaSQL = GT_COM.GTConnection(DaneGospodarza("JKOWAL", "1.47.2"))
        Assert.True(s.InitOK)
        Assert.Equal({"2", "Kowalski Jan", "Haslo2", SerwerSql, "melratra", "melratra", "Melratra1", "2", "47", "False"},
                     {s.GTUserId.ToString, s.GTUserNazwiskoImie, s.GTUserHaslo, s.SqlSrv, s.SqlBaza, s.SqlLogin, s.SqlHaslo, s.GTMagazynId.ToString, s.GTWersja.ToString, s.WinAuth.ToString})
        Assert.Equal(ConnectionState.Open, s.SqlConn.State)
        ' The struct's SqlConn is open after a successful call, so the test closes it itself.
        s.SqlConn.Close()
        ' A version with only two parts, or a non-numeric middle part, gives GTWersja -1.
        Assert.Equal(-1, GT_COM.GTConnection(DaneGospodarza("ADMIN", "1.47")).GTWersja)
        Assert.Equal(-1, GT_COM.GTConnection(DaneGospodarza("ADMIN", "1.x.2")).GTWersja)
        Assert.Equal({"Brak podanego użytkownika w bazie danych"}, ZKomunikatami(Sub() s = GT_COM.GTConnection(DaneGospodarza("NIKT", "1.47.2"))).ToArray())
        Assert.False(s.InitOK)
        Dim Zamkniete = DaneGospodarza("JKOWAL", "1.47.2")
        Zamkniete.Connection.Close()
        ' A closed host connection is reported by its own dialog, and InitOK stays False.
        Assert.Equal({"Nie otwarte połączenie z bazą danych"}, ZKomunikatami(Sub() s = GT_COM.GTConnection(Zamkniete)).ToArray())
        Assert.False(s.InitOK)
    End Sub
End Class
