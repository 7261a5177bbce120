' Zadania biblioteki KompletacjaMELRATRACOM bez bazy danych: komunikaty, licencja, teksty i daty, XML, e-mail, formularze, GT_COM.
Imports System.Xml
Imports KompletacjaMELRATRA_COM

''' <summary>
''' Checks helper routines of the shared library without a database. The routines covered are
''' message display, license reading, date parsing and formatting, hex and password encoding, text
''' helpers, XML lookup, e-mail sending, form utilities and GT_COM connection-string parsing. Shown
''' messages are collected through ZKomunikatami and compared as arrays of texts. E-mail sending
''' runs against a minimal SMTP responder on a loopback port in its own thread, which records every
''' line it receives. The XML test runs under pl-PL culture through WKulturze, so dot-decimal values
''' are read under a culture whose decimal separator is a comma.
''' </summary>
Public Class TestyWspolne

    <Fact>
    Public Sub Komunikaty_BladZOpisemWyjatkuIInfo()
        Dim Wynik As String = ""
        ' blad returns the message, NewLine and the exception text, and shows that same combined
        ' text exactly once.
        Dim Teksty = ZKomunikatami(Sub() Wynik = blad("Błąd zapisu", New Exception("dysk pełny")))
        Assert.Equal("Błąd zapisu" & NewLine() & "dysk pełny", Wynik)
        Assert.Equal({Wynik}, Teksty.ToArray())
        ' A leading "~" keeps the exception detail out of the shown text and also strips the tilde
        ' itself.
        Assert.Equal({"Błąd zapisu"}, ZKomunikatami(Sub() blad("~Błąd zapisu", New Exception("dysk pełny"))).ToArray())
        Assert.Empty(ZKomunikatami(Sub() Wynik = blad(Nothing)))
        Assert.Equal({"Gotowe"}, ZKomunikatami(Sub() info("Gotowe")).ToArray())
        Assert.Equal("Opis" & NewLine() & "Baza danych: firma", blad_opis("Opis", Nothing, Nothing, "firma", True))
    End Sub

    <Fact>
    Public Sub Licencja_BezPlikuDemonstracyjnaAObcyPlikOdrzucony()
        ' A missing license file still counts as success and switches the program into demo mode.
        Assert.True(ReadLicense(IO.Path.Combine(IO.Path.GetTempPath(), "brak_licencji.lic")))
        Assert.True(KompletacjaMELRATRA_COM.Form1.demo)
        Dim Plik As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(Plik, {"To nie jest licencja", "tego programu", "x", "y"})
        Dim Wynik As Boolean = True
        ' A four-line file that is not this program's license shows the error and returns False.
        Assert.Equal({"Błędny plik licencji lub nie od tego programu !"}, ZKomunikatami(Sub() Wynik = ReadLicense(Plik)).ToArray())
        Assert.False(Wynik)
        Assert.Equal("", PassDeCodeLic("A"))
        IO.File.Delete(Plik)
    End Sub

    <Fact>
    Public Sub Str2Date_FormatyIRozpoznawanie()
        ' Without a format argument the year/month/day slash form is read.
        Assert.Equal(#3/5/2024#, Str2Date("2024/03/05"))
        ' With 0 the layout is inferred from each string: dotted text is day-first, dashed text is
        ' year-first, a two-digit year of 45 becomes 1945, "25/03/24" is read day-first because 25
        ' cannot be a month, and "12/25/2024" is read month-first.
        Assert.Equal(#3/5/2024#, Str2Date("05.03.2024", 0))
        Assert.Equal(#3/25/2024#, Str2Date("2024-03-25 12:00", 0))
        Assert.Equal(#3/25/1945#, Str2Date("45-03-25", 0))
        Assert.Equal(#3/25/2024#, Str2Date("25/03/24", 0))
        Assert.Equal(#12/25/2024#, Str2Date("12/25/2024", 0))
        ' An explicit format overrides inference: "05/03/45" in ddmmyy gives 1945, "30.03.05" in
        ' yymmdd gives 2030, and mmddyyyy turns "05/03" into May 3.
        Assert.Equal(#3/5/1945#, Str2Date("05/03/45", Str2DateEnum.ddmmyy))
        Assert.Equal(#3/5/2030#, Str2Date("30.03.05", Str2DateEnum.yymmdd))
        Assert.Equal(#5/3/2024#, Str2Date("05/03/2024", Str2DateEnum.mmddyyyy))
        ' An impossible date (31 April) or a missing day yields DateTime.MinValue instead of an
        ' exception.
        Assert.Equal(DateTime.MinValue, Str2Date("31/04/2024", Str2DateEnum.ddmmyyyy))
        Assert.Equal(DateTime.MinValue, Str2Date("2024/03"))
    End Sub

    <Fact>
    Public Sub Dt2Str_KazdyFormat()
        ' Hours, minutes and seconds appear only in the formats with Czas in their name; EPP
        ' writes zeros for the time part.
        Dim d As New DateTime(2024, 3, 5, 14, 7, 9)
        Dim Oczekiwane As New Dictionary(Of Daty2StrEnum, String) From {
            {Daty2StrEnum.Dt2StrPolska, "2024/03/05"}, {Daty2StrEnum.Dt2StrSQLAmerykanski, "03/05/2024"}, {Daty2StrEnum.Dt2StrEPP, "20240305000000"},
            {Daty2StrEnum.Dt2StrSQL, "'2024/03/05'"}, {Daty2StrEnum.Dt2StrNimiecki, "05.03.24"}, {Daty2StrEnum.Dt2StrSQLCzas, "'2024/03/05 14:07:09'"},
            {Daty2StrEnum.yyMMdd_kropka, "24.03.05"}, {Daty2StrEnum.DT2StrPolskaCzas, "2024/03/05 14:07:09"}, {Daty2StrEnum.Dt2StrSQLCast, "CAST ('2024/03/05' as DateTime)"},
            {Daty2StrEnum.Dt2StrSQLCzasCast, "CAST ('2024/03/05 14:07:09' as DateTime)"}, {Daty2StrEnum.Dt2StrPolskaCiagiem, "20240305"}}
        For Each o In Oczekiwane
            Assert.Equal(o.Value, dt2str(d, o.Key))
        Next
        ' DBNull and 1 January 1900 both format as an empty string.
        Assert.Equal("", dt2str(DBNull.Value))
        Assert.Equal("", dt2str(#1/1/1900#))
    End Sub

    <Fact>
    Public Sub KodowanieParametrow_TamIZPowrotem()
        ' The round trip includes the Chr(254) separators used by startup arguments.
        Dim Tekst As String = "Kowalski Jan" & Chr(254) & "haslo;123" & Chr(254)
        Assert.Equal(Tekst, Hex2Str(Str2Hex(Tekst)))
        ' Each character becomes two uppercase hex digits: K is 4B and o is 6F.
        Assert.Equal("4B6F", Str2Hex("Ko"))
        ' "G" is not a hex digit, so decoding gives an empty string.
        Assert.Equal("", Hex2Str("4G"))
        Dim Kod As String = PassCode("Tajne!Haslo 1")
        Assert.NotEqual("Tajne!Haslo 1", Kod)
        Assert.Equal("Tajne!Haslo 1", PassDeCode(Kod))
        ' An encoded text this short decodes to an empty string.
        Assert.Equal("", PassDeCode("AB"))
    End Sub

    <Fact>
    Public Sub Teksty_NipSqlISlowa()
        ' Spaces, dashes and a comma-separated list are accepted. The NIP weights
        ' 6,5,7,2,3,4,5,6,7 give 118 for 123456321, and 118 mod 11 = 8 matches the last digit 8.
        ' 1234563219 ends in 9 instead, and 12345 is too short.
        Assert.True(SprawdzNipyPoprawne("123-456-32-18, 526 000 12 46"))
        Assert.False(SprawdzNipyPoprawne("1234563219"))
        Assert.False(SprawdzNipyPoprawne("12345"))
        ' True gives a plain quoted value with the apostrophe doubled; the default adds the N
        ' prefix.
        Assert.Equal("'O''Brien'", str2sqlQuot("O'Brien", True))
        Assert.Equal("N'a'", str2sqlQuot("a"))
        ' Embedded double quotes are doubled and the whole name is wrapped in quotes.
        Assert.Equal("""a""""b""", NameConnStr("a""b"))
        Assert.True(StrIsLastCharWhite("koniec,"))
        Assert.False(StrIsLastCharWhite("koniec"))
        ' Words split on spaces with trailing punctuation kept on the preceding word; a dot or
        ' dash also ends a word, and a string of only spaces gives one empty element.
        Assert.Equal({"Abcd", "ggg,", "123!#w"}, StrSplitWhiteCharacters("Abcd ggg, 123!#w"))
        Assert.Equal({"a.", "b-", "c"}, StrSplitWhiteCharacters("a.b-c"))
        Assert.Equal({""}, StrSplitWhiteCharacters("   "))
        Dim Haslo As String = LosoweHaslo(12)
        Assert.Matches("^[0-9a-zA-Z]{12}$", Haslo)
        ' The returned addresses exclude loopback; an IPv6 zone suffix after "%" is cut off before
        ' parsing.
        For Each Adres As String In ip_adress_return().Split({", "}, StringSplitOptions.RemoveEmptyEntries)
            Assert.NotEqual("127.0.0.1", Adres)
            Assert.True(Net.IPAddress.TryParse(Adres.Split("%"c)(0), Nothing))
        Next
    End Sub

    <Fact>
    Public Sub Xml_ElementyAtrybutyITypy()
        WKulturze("pl-PL", AddressOf XmlWPolskiejKulturze)
    End Sub

    Private Sub XmlWPolskiejKulturze()
        Dim Dok As New XmlDocument
        Dok.LoadXml("<dok ilosc=""7"" cena=""12.5"" aktywny=""T"" data=""2024-03-05""><Nazwa>Towar</Nazwa><ILOSC>3</ILOSC><Cena>2.25</Cena><Vat>N</Vat><Data>05.03.2024</Data><Pozycja nr=""1""/></dok>")
        Dim Wezel As XmlNode = Dok.DocumentElement
        ' Element names match regardless of case, and a missing element gives an empty string.
        Assert.Equal("Towar", FindDataXml(Wezel, "nazwa"))
        Assert.Equal("", FindDataXml(Wezel, "brak"))
        ' Attribute names also match regardless of case.
        Assert.Equal("7", FindDataXmlAttribute(Wezel, "ILOSC"))
        Dim i As Integer, d As Decimal, b As Boolean, dt As DateTime, s As String = Nothing
        ' The typed lookups succeed for dot decimals even under pl-PL, read "N" as False and "T"
        ' as True, and read the date with an explicit ddmmyyyy format.
        Assert.True(FindDataXmlType(Wezel, "Ilosc", i)) : Assert.Equal(3, i)
        Assert.True(FindDataXmlType(Wezel, "Cena", d)) : Assert.Equal(2.25D, d)
        Assert.True(FindDataXmlType(Wezel, "Vat", b)) : Assert.False(b)
        Assert.True(FindDataXmlType(Wezel, "Data", dt, Str2DateEnum.ddmmyyyy)) : Assert.Equal(#3/5/2024#, dt)
        ' A failed conversion returns False and leaves -1 in an Integer; the same element read as
        ' a String succeeds.
        Assert.False(FindDataXmlType(Wezel, "Nazwa", i)) : Assert.Equal(-1, i)
        Assert.True(FindDataXmlType(Wezel, "Nazwa", s)) : Assert.Equal("Towar", s)
        Assert.True(FindDataXmlAttributeType(Wezel, "ilosc", i)) : Assert.Equal(7, i)
        Assert.True(FindDataXmlAttributeType(Wezel, "cena", d)) : Assert.Equal(12.5D, d)
        Assert.True(FindDataXmlAttributeType(Wezel, "aktywny", b)) : Assert.True(b)
        ' The attribute date in year-month-day form is read without a format argument.
        Assert.True(FindDataXmlAttributeType(Wezel, "data", dt)) : Assert.Equal(#3/5/2024#, dt)
        Assert.False(FindDataXmlAttributeType(Wezel, "brak", s))
        ' Subelements are also found regardless of case, and a missing one gives Nothing.
        Assert.Equal("1", FindDataXmlAttribute(FindDataSubXml(Wezel, "POZYCJA"), "nr"))
        Assert.Null(FindDataSubXml(Wezel, "brak"))
    End Sub

    <Fact>
    Public Sub Email_AdresyBezOpisuIWysylka()
        Assert.Equal("jan@firma.pl", EmailAddresOnlyWhitoutDescription("Jan Kowalski <jan@firma.pl>"))
        Assert.Equal("jan@firma.pl", EmailAddresOnlyWhitoutDescription("<Jan> jan@firma.pl"))
        Assert.Equal("ola@firma.pl", EmailAddresOnlyWhitoutDescription("mailto:ola@firma.pl"))
        Assert.Equal("", EmailAddresOnlyWhitoutDescription("bez adresu"))
        ' Two addresses in one entry give an empty result.
        Assert.Equal("", EmailAddresOnlyWhitoutDescription("a@b.pl <c@d.pl>"))
        ' Serwer SMTP na tym komputerze: zapisuje adresatów i treść.
        Dim Nasluch As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Nasluch.Start()
        Dim Rozmowa As New List(Of String)
        Dim Serwer As New Threading.Thread(Sub()
                                               ' The responder greets with 220, answers each
                                               ' command with 250, answers DATA with 354 and then
                                               ' waits for a lone "." line, and ends on QUIT with
                                               ' 221; every received line goes into Rozmowa.
                                               Using k = Nasluch.AcceptTcpClient(), st = k.GetStream(), r As New IO.StreamReader(st), w As New IO.StreamWriter(st) With {.AutoFlush = True, .NewLine = vbCrLf}
                                                   w.WriteLine("220 test")
                                                   Dim Dane As Boolean = False
                                                   Do
                                                       Dim Linia As String = r.ReadLine()
                                                       If Linia Is Nothing Then Exit Do
                                                       Rozmowa.Add(Linia)
                                                       If Dane Then
                                                           If Linia = "." Then Dane = False : w.WriteLine("250 ok")
                                                       ElseIf Linia.StartsWith("DATA") Then
                                                           Dane = True : w.WriteLine("354 dalej")
                                                       ElseIf Linia.StartsWith("QUIT") Then
                                                           w.WriteLine("221 koniec") : Exit Do
                                                       Else
                                                           w.WriteLine("250 ok")
                                                       End If
                                                   Loop
                                               End Using
                                           End Sub)
        Serwer.Start()
        Dim Port As Integer = CType(Nasluch.LocalEndpoint, Net.IPEndPoint).Port
        ' The recipient list mixes ";" and "," separators; the entry without an address is
        ' skipped, so exactly two RCPT commands arrive. An empty return value means the send
        ' succeeded.
        Assert.Equal("", SendEmail("Biuro <biuro@firma.pl>", "Jan <jan@firma.pl>; bez adresu, mailto:ola@firma.pl", "", "", "127.0.0.1", "Temat", "Treść", Port))
        ' The timeout on Join keeps a stuck responder from hanging the test.
        Serwer.Join(5000) : Nasluch.Stop()
        Assert.Equal({"RCPT TO:<jan@firma.pl>", "RCPT TO:<ola@firma.pl>"}, Rozmowa.Where(Function(l) l.StartsWith("RCPT")).ToArray())
        Assert.Contains(Rozmowa, Function(l) l.StartsWith("MAIL FROM:<biuro@firma.pl>"))
        ' A recipient list with no usable address returns an error text; the listener has already
        ' been stopped at this point.
        Assert.StartsWith("Błąd wysłania Emaila", SendEmail("a@b.pl", "bez adresu", "", "", "127.0.0.1", "T", "T", Port))
    End Sub

    <Fact>
    Public Sub Formularze_KontrolaPolaPodpowiedzIKopiowanieSiatki()
        Using Okno As New Form With {.Name = "fm_Test"}
            Dim Panel As New Panel With {.Location = New Point(10, 20), .Size = New Size(300, 200), .Name = "pn"}
            Dim Pole As New TextBox With {.Location = New Point(5, 7), .Name = "tx"}
            Dim Lista As New ComboBox With {.Location = New Point(5, 40), .Name = "cb"}
            Dim Siatka As New DataGridView With {.Location = New Point(5, 70), .Size = New Size(280, 120), .Name = "dgv"}
            Panel.Controls.AddRange(New Control() {Pole, Lista, Siatka})
            Okno.Controls.Add(Panel)
            Okno.Show()
            Dim Podpowiedz As New ToolTip
            ' The text box at (5,7) inside the panel at (10,20) gives (15,27) relative to the
            ' form.
            Assert.Equal(New Point(15, 27), ControlXYRelativeTopMost(Pole))
            ' An empty text box fails the check and receives focus; once it has text it passes,
            ' while the combo box needs a selected item to pass.
            Assert.False(konfig_check(Pole, Podpowiedz))
            Assert.True(Pole.Focused)
            Pole.Text = "wartość"
            Assert.True(konfig_check(Pole, Podpowiedz))
            Assert.False(konfig_check(Lista, Podpowiedz))
            Lista.Items.Add("a") : Lista.SelectedIndex = 0
            Assert.True(konfig_check(Lista, Podpowiedz))
            Dim Tabela As New DataTable
            Tabela.Columns.Add("Nazwa") : Tabela.Columns.Add("Ilosc", GetType(Decimal))
            Tabela.Rows.Add("Towar", 2.5D)
            Siatka.DataSource = Tabela
            ' DoEvents lets the grid build its rows from DataSource before a cell is accessed.
            Application.DoEvents()
            TipShowUniGridCell(Siatka, Podpowiedz, "Podpowiedź komórki", Siatka.Rows(0).Cells(0))
            ' The clipboard text must contain both the column header and the cell value.
            Assert.True(kopiuj_grid_do_schowka(Siatka))
            Dim Schowek As String = Clipboard.GetText()
            Assert.Contains("Nazwa", Schowek) : Assert.Contains("Towar", Schowek)
            Dim Obrazek As New Bitmap(100, 20)
            Using g As Graphics = Graphics.FromImage(Obrazek)
                Assert.True(PrintStringMaxWidth(New Printing.PrintPageEventArgs(g, Rectangle.Empty, Rectangle.Empty, Nothing), "Bardzo długi napis do wydruku", Brushes.Black, New Font(FontFamily.GenericSansSerif, 10), 0, 0, 50, True, True))
            End Using
            MeTopMost(Okno)
        End Using
    End Sub

    <Fact>
    Public Sub GTCOM_InitStringValueISzef()
        Dim Napis As String = "Provider=SQLOLEDB;Data Source= srv ;Initial Catalog=baza"
        ' "source=" matches "Data Source=" regardless of case, the surrounding spaces are trimmed,
        ' and a missing key gives an empty string.
        Assert.Equal("srv", GT_COM.InitStringValue(Napis, "source="))
        Assert.Equal("baza", GT_COM.InitStringValue(Napis, "Initial Catalog="))
        Assert.Equal("", GT_COM.InitStringValue(Napis, "Password="))
        Assert.Equal("srv", Wspolne_RALSAZA.InitStringValue(Napis, "Data Source="))
        ' GTUserId 1 counts as Szef, while 2 and Nothing do not.
        Assert.True(GT_COM.Czy_Jest_Szef(New GT_COM.StructBazaSQL With {.GTUserId = 1}))
        Assert.False(GT_COM.Czy_Jest_Szef(New GT_COM.StructBazaSQL With {.GTUserId = 2}))
        Assert.False(GT_COM.Czy_Jest_Szef(Nothing))
    End Sub
End Class
