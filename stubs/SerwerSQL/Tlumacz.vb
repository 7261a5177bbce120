' Tłumaczenie T-SQL wysyłanego przez program na PostgreSQL i wykonanie wsadu: instrukcje proceduralne
' (DECLARE, SET, IF ... BEGIN ... END, @@ROWCOUNT, zmienne tablicowe) wykonuje sam serwer, resztę
' PostgreSQL. Funkcje i widoki ERP (getdate, db_id, object_id, charindex, len, fnMAKE_DOKPARAM,
' sysobjects, sysprocesses, vwDok4ZamGrid, spIdentyfikator, operator + dla tekstu) są w schemat.sql.
Imports System.Text.RegularExpressions
Imports Npgsql

Public Class Tlumacz
    Public ReadOnly Zmienne As New Dictionary(Of String, NpgsqlParameter)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Pg As NpgsqlConnection
    Private ReadOnly TabeleZmienne As New List(Of String)
    Private OstatnieWiersze As Integer = 0
    Private Const IC As RegexOptions = RegexOptions.IgnoreCase
    Private Shared ReadOnly Poczatek As New Regex("^\s*(DECLARE|SET|DELETE|UPDATE|INSERT|IF|BEGIN|END|SELECT)\b", IC)
    Private Shared ReadOnly Zamiany(,) As String = {
        {"\[([^\]]*)\]", "$1"}, {"\b(\w+)\.(\w+)\.(\w+)\b", "$2.$3"}, {"\bISNULL\b", "coalesce"},
        {"\bas\s+datetime\b", "as timestamp"}, {"\bas\s+bit\b", "as boolean"}, {"\bas\s+image\b", "as bytea"},
        {"\bas\s+nvarchar\b", "as varchar"}, {"@@SPID\b", "pg_backend_pid()"}}

    Public Sub New(Polaczenie As NpgsqlConnection)
        Pg = Polaczenie
    End Sub

    ''' <summary>Dzieli wsad na instrukcje (nowa linia zaczynająca się słowem instrukcji) i wykonuje je.</summary>
    Public Sub WykonajWsad(Sql As String, Wynik As Action(Of DataTable, Integer))
        Dim Instrukcje As New List(Of String)
        ' Statements are split by line only: a line that starts with a keyword matched by Poczatek
        ' begins a new statement, and any other line is appended to the previous one. Two
        ' statements on one line therefore stay a single statement, whereas SQL Server parses the
        ' whole batch.
        For Each Linia As String In Sql.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If Linia.Trim = "" Then Continue For
            If Instrukcje.Count = 0 OrElse Poczatek.IsMatch(Linia) Then Instrukcje.Add(Linia.Trim) Else Instrukcje(Instrukcje.Count - 1) &= " " & Linia.Trim
        Next
        Dim i As Integer = 0
        While i < Instrukcje.Count
            i = Wykonaj(Instrukcje, i, True, Wynik)
        End While
    End Sub

    Private Function Wykonaj(Instrukcje As List(Of String), i As Integer, Wykonac As Boolean, Wynik As Action(Of DataTable, Integer)) As Integer
        Dim s As String = Instrukcje(i)
        If Regex.IsMatch(s, "^BEGIN$", IC) Then
            i += 1
            While Not Regex.IsMatch(Instrukcje(i), "^END$", IC)
                i = Wykonaj(Instrukcje, i, Wykonac, Wynik)
            End While
            Return i + 1
        End If
        Dim IfWarunek As Match = Regex.Match(s, "^IF\s+(.*)$", IC)
        If Not IfWarunek.Success Then
            If Wykonac Then WykonajProsta(s, Wynik)
            Return i + 1
        End If
        ' Warunek kończy się na słowie instrukcji poza nawiasami; reszta linii to instrukcja warunkowa.
        Dim Tekst As String = IfWarunek.Groups(1).Value, Glebokosc As Integer = 0, Koniec As Integer = Tekst.Length
        For k As Integer = 0 To Tekst.Length - 1
            If Tekst(k) = "("c Then Glebokosc += 1
            If Tekst(k) = ")"c Then Glebokosc -= 1
            If Glebokosc = 0 AndAlso (k = 0 OrElse Not Char.IsLetterOrDigit(Tekst(k - 1))) AndAlso Poczatek.IsMatch(Tekst.Substring(k)) Then Koniec = k : Exit For
        Next
        Dim Spelniony As Boolean = Wykonac AndAlso CBool(Wybierz("SELECT CASE WHEN " & Tekst.Substring(0, Koniec) & " THEN true ELSE false END").Rows(0)(0))
        If Koniec < Tekst.Length Then
            If Spelniony Then WykonajProsta(Tekst.Substring(Koniec).Trim, Wynik)
            Return i + 1
        End If
        Return Wykonaj(Instrukcje, i + 1, Spelniony, Wynik)
    End Function

    Private Sub WykonajProsta(s As String, Wynik As Action(Of DataTable, Integer))
        Dim m As Match = Regex.Match(s, "^DECLARE\s+@(\w+)\s+(AS\s+)?(\w+)\s*(.*)$", IC)
        If m.Success Then
            If m.Groups(3).Value.ToUpper = "TABLE" Then
                TabeleZmienne.Add(m.Groups(1).Value)
                Wybierz("CREATE TEMP TABLE _tv_" & m.Groups(1).Value & " " & m.Groups(4).Value)
            ElseIf Not Zmienne.ContainsKey("@" & m.Groups(1).Value) Then
                Zmienne("@" & m.Groups(1).Value) = New NpgsqlParameter("@" & m.Groups(1).Value, DBNull.Value)
            End If
            Return
        End If
        m = Regex.Match(s, "^SET\s+(@\w+)\s*=\s*(.*)$", IC)
        If m.Success Then
            Dim Zrodlo As String = m.Groups(2).Value.Trim
            Dim Par As NpgsqlParameter
            If Zmienne.ContainsKey(Zrodlo) Then
                Par = Zmienne(Zrodlo).Clone()
            Else
                Par = New NpgsqlParameter With {.Value = Wybierz("SELECT " & Zrodlo).Rows(0)(0)}
            End If
            Par.ParameterName = m.Groups(1).Value
            Zmienne(m.Groups(1).Value) = Par
            Return
        End If
        ' Session options such as SET LANGUAGE or SET NOCOUNT are skipped, whereas SQL Server
        ' applies them.
        If Regex.IsMatch(s, "^SET\s", IC) Then Return ' SET LANGUAGE i inne ustawienia sesji
        Dim Tabela As DataTable = Wybierz(s)
        If Tabela.Columns.Count > 0 Then Wynik(Tabela, 0) Else Wynik(Nothing, OstatnieWiersze)
    End Sub

    ''' <summary>Tłumaczy instrukcję, wykonuje ją w PostgreSQL i zwraca wynik (pusta tabela, gdy bez kolumn).</summary>
    Public Function Wybierz(s As String) As DataTable
        Dim Pisownia As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Slowo As Match In Regex.Matches(s, "[A-Za-z_]\w*")
            If Not Pisownia.ContainsKey(Slowo.Value) Then Pisownia(Slowo.Value) = Slowo.Value
        Next
        Dim Parametry As New List(Of String)
        Dim Sql As String = Przetlumacz(s, Parametry)
        Dim Tabela As New DataTable
        Using cmd As New NpgsqlCommand(Sql, Pg)
            For Each Nazwa As String In Parametry.Distinct(StringComparer.OrdinalIgnoreCase)
                If Zmienne.ContainsKey(Nazwa) Then
                    Dim Par As NpgsqlParameter = Zmienne(Nazwa).Clone()
                    Par.ParameterName = Nazwa
                    cmd.Parameters.Add(Par)
                End If
            Next
            Using r As NpgsqlDataReader = cmd.ExecuteReader()
                For k As Integer = 0 To r.FieldCount - 1
                    Dim Nazwa As String = r.GetName(k)
                    If Pisownia.ContainsKey(Nazwa) Then Nazwa = Pisownia(Nazwa)
                    ' A repeated column name gets its ordinal appended, unlike SQL Server, which
                    ' returns duplicate names unchanged.
                    If Tabela.Columns.Contains(Nazwa) Then Nazwa &= k.ToString
                    Tabela.Columns.Add(Nazwa, r.GetFieldType(k))
                Next
                Dim Wartosci(r.FieldCount - 1) As Object
                While r.Read()
                    r.GetValues(Wartosci)
                    Tabela.Rows.Add(Wartosci)
                End While
                r.Close()
                OstatnieWiersze = If(Tabela.Columns.Count > 0, Tabela.Rows.Count, Math.Max(r.RecordsAffected, 0))
            End Using
        End Using
        Return Tabela
    End Function

    ''' <summary>Zamiany poza literałami; N'..' traci N, alias 'x' staje się "x"; TOP n idzie na koniec jako LIMIT.</summary>
    Private Function Przetlumacz(s As String, Parametry As List(Of String)) As String
        Dim Wynik As New Text.StringBuilder, Kod As New Text.StringBuilder
        Dim k As Integer = 0
        While k < s.Length
            Dim NPrefiks As Boolean = (s(k) = "N"c Or s(k) = "n"c) AndAlso k + 1 < s.Length AndAlso s(k + 1) = "'"c AndAlso (k = 0 OrElse Not Char.IsLetterOrDigit(s(k - 1)))
            If s(k) = "'"c Or NPrefiks Then
                If NPrefiks Then k += 1
                Dim Koniec As Integer = k + 1
                While Koniec < s.Length AndAlso Not (s(Koniec) = "'"c AndAlso (Koniec + 1 >= s.Length OrElse s(Koniec + 1) <> "'"c))
                    Koniec += If(s(Koniec) = "'"c, 2, 1)
                End While
                Dim Literal As String = s.Substring(k, Koniec - k + 1)
                Dim CzyAlias As Boolean = Regex.IsMatch(Kod.ToString, "\bas\s*$", IC)
                Wynik.Append(Zamien(Kod.ToString, Parametry)) : Kod.Clear()
                Wynik.Append(If(CzyAlias, """" & Literal.Trim("'"c) & """", Literal))
                k = Koniec + 1
            Else
                Kod.Append(s(k)) : k += 1
            End If
        End While
        Wynik.Append(Zamien(Kod.ToString, Parametry))
        Dim Sql As String = Wynik.ToString
        Dim Top As Match = Regex.Match(Sql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s", IC)
        If Top.Success Then Sql = "SELECT " & Sql.Substring(Top.Length) & " LIMIT " & Top.Groups(1).Value
        Return Regex.Replace(Sql, "^(INSERT\s+INTO\s+.+?)\s+OUTPUT\s+Inserted\.(\w+)\s+INTO\s+(\w+)\s+(VALUES|SELECT)\b\s*(.*)$",
                             "WITH _ins AS ($1 $4 $5 RETURNING $2) INSERT INTO $3 SELECT $2 FROM _ins", IC Or RegexOptions.Singleline)
    End Function

    Private Function Zamien(Kod As String, Parametry As List(Of String)) As String
        For z As Integer = 0 To Zamiany.GetUpperBound(0)
            Kod = Regex.Replace(Kod, Zamiany(z, 0), Zamiany(z, 1), IC)
        Next
        Kod = Regex.Replace(Kod, "@@ROWCOUNT\b", OstatnieWiersze.ToString, IC)
        For Each Tv As String In TabeleZmienne
            Kod = Regex.Replace(Kod, "@" & Tv & "\b", "_tv_" & Tv, IC)
        Next
        For Each Par As Match In Regex.Matches(Kod, "@\w+")
            Parametry.Add(Par.Value)
        Next
        Return Kod
    End Function

    ''' <summary>Usuwa tabele zmiennych wsadu.</summary>
    Public Sub Sprzataj()
        For Each Tv As String In TabeleZmienne
            Try
                Using cmd As New NpgsqlCommand("DROP TABLE IF EXISTS _tv_" & Tv, Pg)
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class
