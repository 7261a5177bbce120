Imports InsERT
''' <summary>
''' Główne okno programu. Start: licencja, argument od KompletacjaMELRATRAClass.Wykonaj, baza
''' danych, magazyny i ustawienia, Sfera; zamknięcie okna kończy Sferę.
''' </summary>
Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Shared, so every instance sees the one set of settings that Start loads.
    ''' </summary>
    Public Shared konf As New Konfiguracja
    ''' <summary>
    ''' Start fills it with id, symbol and name, sorted by symbol. PokazDokumenty looks up warehouse
    ''' symbols in it by mag_id.
    ''' </summary>
    Public Shared DTMagazyny As New DataTable
    Public Polaczenie As StructBazaSQL_NonCOM
    Public MagazynId As Integer
    Public ReadOnly Sfera As New GT_SferaGT
    Friend WithEvents bt_Dokumenty As New Button With {.Text = "Dokumenty FS / PA / ZK", .Location = New Point(12, 12), .Size = New Size(260, 30)}
    Friend WithEvents bt_Zamowienia As New Button With {.Text = "Zamówienia od klientów ZK", .Location = New Point(12, 48), .Size = New Size(260, 30)}
    Friend WithEvents bt_Konfiguracja As New Button With {.Text = "Konfiguracja", .Location = New Point(12, 84), .Size = New Size(260, 30)}

    ''' <summary>
    ''' Ustawienia programu trzymane w rejestrze (RegistryConfiguration). Argumenty Nothing
    ''' oznaczają program KompletacjaMELRATRA i nazwy wartości z przedrostkiem "konf_".
    ''' </summary>
    Public Class Konfiguracja
        ''' <summary>
        ''' ReadConfig passes each field's current value as the default, so -1 stays when the
        ''' registry has no value.
        ''' </summary>
        Public VInt1 As Integer = -1
        Public VInt2 As Integer = -1
        Public VBool1, VBool2, VBool3, VBool4, VBool5, VBool6, VBool7 As Boolean

        Public Sub ReadConfig(Optional NazwaProgramu As String = Nothing, Optional Przedrostek As String = Nothing)
            Dim rk As New RegistryConfiguration(If(NazwaProgramu, "KompletacjaMELRATRA"), False)
            ' Each public field is read under the prefix plus the field name, then converted to
            ' the field's type. SetValue stores a Boolean as the text "True", and ChangeType turns
            ' that back into True.
            For Each Pole As Reflection.FieldInfo In GetType(Konfiguracja).GetFields()
                Pole.SetValue(Me, Convert.ChangeType(rk.ReadRegConfigKey(If(Przedrostek, "konf_") & Pole.Name, Pole.GetValue(Me)), Pole.FieldType))
            Next
        End Sub

        Public Sub WriteConfig(NazwaProgramu As String, Przedrostek As String)
            ' Unlike ReadConfig, both arguments are required here, but Nothing still selects the
            ' default program name and prefix.
            Dim rk As New RegistryConfiguration(If(NazwaProgramu, "KompletacjaMELRATRA"), False)
            For Each Pole As Reflection.FieldInfo In GetType(Konfiguracja).GetFields()
                rk.WriteRegConfigKey(If(Przedrostek, "konf_") & Pole.Name, Pole.GetValue(Me))
            Next
        End Sub
    End Class

    Public Shared Sub Main(Argumenty() As String)
        Application.EnableVisualStyles()
        Dim Okno As New Form1
        ' When Start returns False, the program ends without showing the window.
        If Okno.Start(Argumenty) Then Application.Run(Okno)
    End Sub

    Public Sub New()
        Text = "Kompletacja"
        ClientSize = New Size(284, 126)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        Controls.AddRange(New Control() {bt_Dokumenty, bt_Zamowienia, bt_Konfiguracja})
    End Sub

    ''' <summary>
    ''' Argument: Str2Hex dziewięciu wartości, każda z Chr(254) na końcu, i "TzG3": magazyn, id
    ''' operatora, operator, hasło operatora, autentykacja Windows, baza, serwer, login SQL,
    ''' zakodowane hasło SQL. False kończy program.
    ''' </summary>
    Public Function Start(Argumenty() As String) As Boolean
        If Not ReadLicense() Then Return False
        Dim Wartosci() As String = {}
        ' The only accepted form is one argument ending in "TzG3". Those four characters are cut
        ' off, and the rest is hex-decoded and split on Chr(254). Nine values, each with a
        ' trailing separator, give ten parts, the last one empty.
        If Argumenty.Length = 1 AndAlso Argumenty(0).EndsWith("TzG3") Then Wartosci = Hex2Str(Argumenty(0).Substring(0, Argumenty(0).Length - 4)).Split(Chr(254))
        ' Only the warehouse id and the operator id are checked as numbers, because they go
        ' through CInt below.
        If Wartosci.Length <> 10 OrElse Not IsNumeric(Wartosci(0)) OrElse Not IsNumeric(Wartosci(1)) Then
            blad("Błędny parametr uruchomienia programu", Nothing, Nothing, Nothing)
            Return False
        End If
        MagazynId = CInt(Wartosci(0))
        With Polaczenie
            .GTUserId = CInt(Wartosci(1)) : .GTUserNazwiskoImie = Wartosci(2) : .GTUserHaslo = Wartosci(3)
            .WinAuth = (Wartosci(4) = "1") : .SqlBaza = Wartosci(5) : .SqlSrv = Wartosci(6) : .SqlLogin = Wartosci(7)
            ' GTNazwaPodmiotu receives the database name.
            .SqlHaslo = PassDeCode(Wartosci(8)) : .GTNazwaPodmiotu = Wartosci(5)
        End With
        ' Start stops at the first step that fails: SQL setup, reading warehouses, or starting
        ' Sfera.
        If Not UstawSQL(Polaczenie, Text, Me) Then Return False
        If Not sql_Select(Polaczenie.SqlConn, True, DTMagazyny, "SELECT mag_id, mag_symbol, mag_nazwa FROM dbo.sl_Magazyn ORDER BY mag_symbol", "Błąd odczytu magazynów") Then Return False
        ' The settings are read after the database is ready. Missing values keep the field
        ' defaults.
        konf.ReadConfig()
        Dim Postep As New ProgresInfoBar
        ' A text-only progress window covers the time SferaStart blocks. PgStop closes it whatever
        ' the result.
        Postep.PgStart(False, True, Me, "Uruchamianie Sfery GT...")
        Dim SferaOK As Boolean = Sfera.SferaStart(Polaczenie, ProduktEnum.gtaProduktSubiekt, Me)
        Postep.PgStop()
        ' The warehouse is set only after a successful start. The result tells Main whether to run
        ' the window.
        If SferaOK Then Sfera.UstawMagazyn(MagazynId)
        Return SferaOK
    End Function

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Sfera.ZamknijSfera()
    End Sub

    Private Sub bt_Dokumenty_Click(sender As Object, e As EventArgs) Handles bt_Dokumenty.Click
        ' Type 16 is also what bt_Zamowienia_Click passes, and there it is the only type.
        PokazDokumenty(New Integer() {2, 21, 16})
    End Sub

    Private Sub bt_Zamowienia_Click(sender As Object, e As EventArgs) Handles bt_Zamowienia.Click
        PokazDokumenty(New Integer() {16})
    End Sub

    Private Sub bt_Konfiguracja_Click(sender As Object, e As EventArgs) Handles bt_Konfiguracja.Click
        Using fm As New fm_Konfiguracja
            fm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Lista dokumentów wybranych typów (z podtypami), a wybrane dokumenty w oknie LogResult.</summary>
    Friend Sub PokazDokumenty(Typy() As Integer)
        Dim Lista As List(Of GT_DokList.StrDokResult) = GT_DokList.GTDokListInit(Me, Polaczenie.SqlConn, Typy, GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy, True, MagazynId)
        Dim Log As New LogResult
        Log.PgStart(False, True, Me)
        For Each Dok As GT_DokList.StrDokResult In Lista
            ' A document whose warehouse is not in DTMagazyny is shown with an empty symbol.
            Dim Mag() As DataRow = DTMagazyny.Select("mag_id=" & Dok.MagId)
            Log.m(Dok.NrPelny & "   " & dt2str(Dok.DataWyst) & "   " & If(Mag.Length > 0, Mag(0)("mag_symbol"), "") & NewLine())
        Next
        ' The count line is written even when no documents were chosen. It then reads 0.
        Log.m("Ilość dokumentów: " & Lista.Count)
        Log.LogPrzyciski()
    End Sub
End Class
