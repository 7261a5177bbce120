' Zastępstwo (stand-in) serwera Microsoft SQL Server: przyjmuje połączenia SqlClient protokołem TDS
' (PRELOGIN bez szyfrowania, LOGIN7, wsady SQL i wywołania RPC) na porcie pętli zwrotnej i każde
' polecenie przekazuje do PostgreSQL (Npgsql) po przetłumaczeniu T-SQL (klasa Tlumacz).
' Uruchomienie: SerwerSQL.exe PORT_TDS HOST_PG PORT_PG
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql

Module SerwerSQL
    Public HostPg As String
    Public PortPg As Integer

    Sub Main(Argumenty() As String)
        HostPg = Argumenty(1) : PortPg = CInt(Argumenty(2))
        Dim Nasluch As New TcpListener(IPAddress.Loopback, CInt(Argumenty(0)))
        Nasluch.Start()
        Console.WriteLine("SerwerSQL nasłuchuje na 127.0.0.1," & Argumenty(0))
        Do
            Dim s As New Sesja(Nasluch.AcceptTcpClient())
            Dim w As New Threading.Thread(AddressOf s.Obsluz) With {.IsBackground = True}
            w.Start()
        Loop
    End Sub
End Module

''' <summary>Jedno połączenie klienta TDS i jego połączenie z PostgreSQL.</summary>
Public Class Sesja
    Private Const DONE_MORE As Integer = 1, DONE_ERROR As Integer = 2, DONE_COUNT As Integer = &H10
    Private ReadOnly Klient As TcpClient
    Private ReadOnly Strumien As NetworkStream
    Private RozmiarPakietu As Integer = 4096
    Private TypPakietu As Byte
    Private W As New IO.MemoryStream
    Private Pg As NpgsqlConnection
    Private ReadOnly Win1252 As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly Kolacja() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(k As TcpClient)
        Klient = k : Strumien = k.GetStream()
    End Sub

    Public Sub Obsluz()
        Try
            Do
                Dim Dane() As Byte = CzytajWiadomosc()
                If Dane Is Nothing Then Exit Do
                Select Case TypPakietu
                    Case &H12 : Prelogin()
                    Case &H10 : If Not Zaloguj(Dane) Then Exit Do
                    Case &H1 : Wykonaj(Encoding.Unicode.GetString(Dane, BitConverter.ToInt32(Dane, 0), Dane.Length - BitConverter.ToInt32(Dane, 0)), New Tlumacz(Pg), False)
                    Case &H3 : Rpc(Dane)
                    ' Any other packet type, an attention (cancel) request included, gets only a
                    ' plain DONE with status 0, whereas SQL Server answers an attention with a
                    ' DONE that carries the attention-acknowledged flag.
                    Case Else : Done(&HFD, 0, 0)
                End Select
                Wyslij()
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("SerwerSQL: " & ex.Message)
        Finally
            Klient.Close()
            If Pg IsNot Nothing Then Pg.Dispose()
        End Try
    End Sub

#Region "Pakiety"
    Private Function CzytajWiadomosc() As Byte()
        Dim Wynik As New IO.MemoryStream
        Dim Naglowek(7) As Byte
        Do
            If Not Czytaj(Naglowek) Then Return Nothing
            TypPakietu = Naglowek(0)
            Dim Tresc((Naglowek(2) * 256 + Naglowek(3)) - 9) As Byte
            If Not Czytaj(Tresc) Then Return Nothing
            Wynik.Write(Tresc, 0, Tresc.Length)
            If (Naglowek(1) And 1) = 1 Then Return Wynik.ToArray()
        Loop
    End Function

    Private Function Czytaj(Bufor() As Byte) As Boolean
        Dim Razem As Integer = 0
        While Razem < Bufor.Length
            Dim n As Integer = Strumien.Read(Bufor, Razem, Bufor.Length - Razem)
            If n <= 0 Then Return False
            Razem += n
        End While
        Return True
    End Function

    ''' <summary>Wysyła zebraną odpowiedź w pakietach typu 4 nie większych niż uzgodniony rozmiar.</summary>
    Private Sub Wyslij()
        Dim Dane() As Byte = W.ToArray() : W = New IO.MemoryStream
        Dim Pozycja As Integer = 0, Numer As Integer = 1
        Do
            Dim Dlugosc As Integer = Math.Min(RozmiarPakietu - 8, Dane.Length - Pozycja)
            Dim Ostatni As Boolean = Pozycja + Dlugosc >= Dane.Length
            Dim Pakiet() As Byte = {4, If(Ostatni, 1, 0), (Dlugosc + 8) \ 256, (Dlugosc + 8) Mod 256, 0, 0, Numer Mod 256, 0}
            Strumien.Write(Pakiet, 0, 8) : Strumien.Write(Dane, Pozycja, Dlugosc)
            Pozycja += Dlugosc : Numer += 1
            If Ostatni Then Exit Do
        Loop
    End Sub

    Private Sub B(ParamArray v() As Byte)
        W.Write(v, 0, v.Length)
    End Sub
    Private Sub U16(v As Integer)
        B(CByte(v And &HFF), CByte((v >> 8) And &HFF))
    End Sub
    Private Sub I32(v As Integer)
        B(BitConverter.GetBytes(v))
    End Sub
    Private Sub BVarchar(s As String)
        B(CByte(s.Length)) : B(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Token z długością USHORT: treść zapisana przez Tresc trafia za typ i długość.</summary>
    Private Sub Token(Typ As Byte, Tresc As Action)
        Dim Zewn As IO.MemoryStream = W
        W = New IO.MemoryStream : Tresc()
        Dim Dane() As Byte = W.ToArray() : W = Zewn
        B(Typ) : U16(Dane.Length) : B(Dane)
    End Sub

    Private Sub Done(Typ As Byte, Status As Integer, Wiersze As Long)
        B(Typ) : U16(Status) : U16(0) : B(BitConverter.GetBytes(Wiersze))
    End Sub

    Private Sub Blad(Numer As Integer, Klasa As Byte, Tekst As String)
        Token(&HAA, Sub()
                        I32(Numer) : B(1, Klasa) : U16(Tekst.Length) : B(Encoding.Unicode.GetBytes(Tekst))
                        BVarchar("SerwerSQL") : BVarchar("") : I32(1)
                    End Sub)
    End Sub
#End Region

#Region "Logowanie"
    Private Sub Prelogin()
        ' This always reports encryption as not supported and MARS as off, so the session
        ' continues unencrypted; SQL Server can offer or require TLS instead.
        B(0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF)
        B(16, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0)
    End Sub

    Private Function Napis(Dane() As Byte, Poz As Integer) As String
        Return Encoding.Unicode.GetString(Dane, BitConverter.ToUInt16(Dane, Poz), BitConverter.ToUInt16(Dane, Poz + 2) * 2)
    End Function

    ''' <summary>LOGIN7: login, hasło i baza sprawdza PostgreSQL; nazwa komputera staje się application_name.</summary>
    Private Function Zaloguj(Dane() As Byte) As Boolean
        RozmiarPakietu = BitConverter.ToInt32(Dane, 8)
        Dim Haslo() As Byte = Encoding.Unicode.GetBytes(Napis(Dane, 44))
        For i As Integer = 0 To Haslo.Length - 1
            Dim x As Integer = Haslo(i) Xor &HA5
            Haslo(i) = CByte(((x And &HF) << 4) Or (x >> 4))
        Next
        Dim Uzytkownik As String = Napis(Dane, 40), Baza As String = Napis(Dane, 68)
        Dim Bld As New NpgsqlConnectionStringBuilder With {.Host = HostPg, .Port = PortPg, .Username = Uzytkownik, .Password = Encoding.Unicode.GetString(Haslo),
                                                          .Database = Baza, .ApplicationName = Left(Napis(Dane, 36), 63), .Pooling = False, .SearchPath = "dbo,public"}
        Try
            Pg = New NpgsqlConnection(Bld.ConnectionString)
            Pg.Open()
        Catch ex As Exception
            Blad(18456, 14, "Login failed for user '" & Uzytkownik & "'. " & ex.Message)
            Done(&HFD, DONE_ERROR, 0) : Wyslij()
            Return False
        End Try
        Token(&HE3, Sub()
                        B(1) : BVarchar(Baza) : BVarchar("master")
                    End Sub)
        Token(&HE3, Sub()
                        B(7, 5) : B(Kolacja) : B(0)
                    End Sub)
        Token(&HE3, Sub()
                        B(4) : BVarchar(RozmiarPakietu.ToString) : BVarchar("4096")
                    End Sub)
        Token(&HAD, Sub()
                        B(1, &H74, 0, 0, 4) : BVarchar("Microsoft SQL Server") : B(16, 0, 0, 0)
                    End Sub)
        Done(&HFD, 0, 0)
        Return True
    End Function
#End Region

#Region "RPC"
    ''' <summary>sp_executesql (SQL i parametry) albo procedura wołana po nazwie (funkcja PostgreSQL z parametrami OUT).</summary>
    Private Sub Rpc(Dane() As Byte)
        Dim p As Integer = BitConverter.ToInt32(Dane, 0)
        Dim DlNazwy As Integer = BitConverter.ToUInt16(Dane, p) : p += 2
        Dim Procedura As String = ""
        ' A procedure sent by number rather than by name is always run as sp_executesql, whatever
        ' the number, while SQL Server maps each number to its own system procedure.
        If DlNazwy = &HFFFF Then
            p += 2
        Else
            Procedura = Encoding.Unicode.GetString(Dane, p, DlNazwy * 2) : p += DlNazwy * 2
        End If
        p += 2
        Dim Parametry As New List(Of NpgsqlParameter), Wyjsciowe As New List(Of Integer)
        While p < Dane.Length
            Dim DlNazwyPar As Integer = Dane(p)
            Dim Nazwa As String = Encoding.Unicode.GetString(Dane, p + 1, DlNazwyPar * 2) : p += 1 + DlNazwyPar * 2
            Dim Status As Byte = Dane(p) : p += 1
            If (Status And 1) = 1 Then Wyjsciowe.Add(Parametry.Count)
            Parametry.Add(TypyTds.CzytajParametr(Dane, p, Nazwa))
        End While
        Dim t As New Tlumacz(Pg)
        If Procedura = "" Then
            For i As Integer = 2 To Parametry.Count - 1
                t.Zmienne(Parametry(i).ParameterName) = Parametry(i)
            Next
            Wykonaj(CStr(Parametry(0).Value), t, True)
            Return
        End If
        Try
            Dim Wejsciowe As New List(Of String)
            For i As Integer = 0 To Parametry.Count - 1
                If Not Wyjsciowe.Contains(i) Then Wejsciowe.Add(Parametry(i).ParameterName) : t.Zmienne(Parametry(i).ParameterName) = Parametry(i)
            Next
            Dim Tabela As DataTable = t.Wybierz("SELECT * FROM " & Procedura.Replace("[", "").Replace("]", "") & "(" & String.Join(",", Wejsciowe) & ")")
            ' The return status here is always 0, whereas SQL Server sends the value the procedure
            ' actually returned.
            B(&H79) : I32(0)
            For Each i As Integer In Wyjsciowe
                Dim Nazwa As String = Parametry(i).ParameterName
                B(&HAC) : U16(i) : BVarchar(Nazwa) : B(1) : I32(0) : U16(0)
                Dim Kol As DataColumn = Tabela.Columns(Nazwa.TrimStart("@"c))
                TypyTds.ZapiszTyp(W, Kol.DataType, Tabela, Kol.Ordinal, Kolacja)
                TypyTds.ZapiszWartosc(W, Tabela.Rows(0)(Kol), Tabela, Kol.Ordinal)
            Next
            Done(&HFE, 0, 0)
        Catch ex As Exception
            Blad(50000, 16, ex.Message) : Done(&HFE, DONE_ERROR, 0)
        End Try
    End Sub
#End Region

    ''' <summary>Wykonuje wsad instrukcja po instrukcji; każdy zbiór wyników i liczba wierszy idzie do klienta.</summary>
    Private Sub Wykonaj(Sql As String, t As Tlumacz, CzyRpc As Boolean)
        Dim TokenDone As Byte = If(CzyRpc, &HFF, &HFD)
        Try
            t.WykonajWsad(Sql, Sub(Tabela As DataTable, Wiersze As Integer)
                                   If Tabela IsNot Nothing Then WyslijTabele(Tabela) : Wiersze = Tabela.Rows.Count
                                   Done(TokenDone, DONE_MORE Or DONE_COUNT, Wiersze)
                               End Sub)
            Done(If(CzyRpc, &HFE, &HFD), 0, 0)
        Catch ex As Exception
            Blad(50000, 16, ex.Message)
            Done(If(CzyRpc, &HFE, &HFD), DONE_ERROR, 0)
        Finally
            t.Sprzataj()
        End Try
    End Sub

    Private Sub WyslijTabele(Tabela As DataTable)
        B(&H81) : U16(Tabela.Columns.Count)
        For Each Kol As DataColumn In Tabela.Columns
            ' Every column is sent with user type 0 and flagged nullable, while SQL Server reports
            ' each column's real nullability.
            I32(0) : U16(1)
            TypyTds.ZapiszTyp(W, Kol.DataType, Tabela, Kol.Ordinal, Kolacja)
            BVarchar(Kol.ColumnName)
        Next
        For Each Wiersz As DataRow In Tabela.Rows
            B(&HD1)
            For Each Kol As DataColumn In Tabela.Columns
                TypyTds.ZapiszWartosc(W, Wiersz(Kol), Tabela, Kol.Ordinal)
            Next
        Next
    End Sub
End Class
