Option Explicit On

Imports System.Data.SqlClient

Partial Public Class Wspolne_RALSAZA

    ''' <summary>
    ''' Lookup of document type to group, indexed by the document type value.
    ''' </summary>
    Public Shared relacja_dok_typ_fl_grupy() As Short =
    {
      -1,
      10, 4,
      10, 4,
      11, 5,
      -1,
      -1,
      12, 13,
      12, 13,
      12, 7,
       9, 8,
      -1,
      -1,
      -1,
      -1,
       6
    }

    ''' <summary>
    ''' Gives the environment's line separator, which blad_opis uses to put each added detail on its
    ''' own line.
    ''' </summary>
    Public Shared Function NewLine() As String
        Return System.Environment.NewLine
    End Function


    ''' <summary>
    ''' Builds the text through blad_opis with server and database details allowed, shows it in a
    ''' critical message box and returns it, so the caller can also pass it on.
    ''' </summary>
    Public Shared Function blad(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing,
                                Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing) As String

        Dim errorMessage As String = ""
        Dim show_err_msg As Boolean = True
        ' With Nothing as the text, no box is shown and an empty string is returned.
        If opis_par IsNot Nothing Then
            ' A leading "~" is dropped and show_err_msg goes to blad_opis as False; a lone "~"
            ' stays as the text.
            If opis_par.Length > 1 And Left(opis_par, 1) = "~" Then
                opis_par = opis_par.Substring(1)
                show_err_msg = False
            End If

            ' A leading "~" only leaves out ex.Message; server and database still appear, because
            ' PokazSzczegoly keeps its default True.
            errorMessage = blad_opis(opis_par, ex, mycon, db, show_err_msg)

            ' The box title is Form1.reg_proj with underscores turned into spaces and outer spaces
            ' trimmed, e.g. "Projekt_A_" gives "Projekt A".
            MsgBox(errorMessage, MsgBoxStyle.Critical, Form1.reg_proj.Replace("_", " ").Trim())

        End If
        Return errorMessage
    End Function


    ''' <summary>
    ''' Uses the same title rule as blad, with an information icon, and shows the text unchanged.
    ''' </summary>
    Public Shared Sub info(ByVal opis_par As String)
        MsgBox(opis_par, MsgBoxStyle.Information, Form1.reg_proj.Replace("_", " ").Trim())
    End Sub

    ''' <summary>
    ''' Tekst błędu, który pokazuje blad i który GT_SferaGT zapamiętuje; sam niczego nie pokazuje.
    ''' show_err_msg dołącza opis wyjątku, PokazSzczegoly serwer i bazę danych.
    ''' </summary>
    Public Shared Function blad_opis(ByVal opis_par As String, ByVal ex As Exception, ByVal mycon As SqlConnection, ByVal db As String,
                                     ByVal show_err_msg As Boolean, Optional ByVal PokazSzczegoly As Boolean = True) As String
        ' Example: opis_par "Brak", ex.Message "Timeout", DataSource "SRV1" and db "GT" give four
        ' lines: "Brak", "Timeout", "Serwer: SRV1", "Baza danych: GT". With show_err_msg False the
        ' second line is left out, and an empty db adds no line.
        Dim opis As String = opis_par
        If show_err_msg AndAlso ex IsNot Nothing Then opis &= NewLine() & ex.Message
        If PokazSzczegoly AndAlso mycon IsNot Nothing Then opis &= NewLine() & "Serwer: " & mycon.DataSource
        If PokazSzczegoly AndAlso Not String.IsNullOrEmpty(db) Then opis &= NewLine() & "Baza danych: " & db
        Return opis
    End Function

    ''' <summary>
    ''' Makes the form topmost for a moment to bring it in front. DoEvents lets the window handle
    ''' activation before the old TopMost value comes back, so the form does not stay above other
    ''' windows. A Nothing form is ignored.
    ''' </summary>
    Public Shared Sub MeTopMost(ByVal MeForm As Form)
        If MeForm Is Nothing Then Exit Sub
        Dim StaryTopMost As Boolean = MeForm.TopMost
        MeForm.TopMost = True
        MeForm.BringToFront()
        MeForm.Activate()
        Application.DoEvents()
        MeForm.TopMost = StaryTopMost
    End Sub

    ''' <summary>
    ''' Closes any connection whose state is not Closed. Nothing is accepted, and any exception is
    ''' discarded, so the call never throws.
    ''' </summary>
    Public Shared Sub ZamknijSQL(ByVal MyConn As SqlConnection)
        Try
            If MyConn IsNot Nothing AndAlso MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The members have no explicit values, so they are numbered 0 to 10 in declaration order, and
    ''' inserting one shifts the numbers of those after it.
    ''' </summary>
    Public Enum Daty2StrEnum
        Dt2StrPolska
        Dt2StrSQLAmerykanski
        Dt2StrEPP
        Dt2StrSQL
        Dt2StrNimiecki
        Dt2StrSQLCzas
        yyMMdd_kropka
        DT2StrPolskaCzas
        Dt2StrSQLCast
        Dt2StrSQLCzasCast
        Dt2StrPolskaCiagiem
    End Enum

    ''' <summary>
    ''' 0 oznacza w Str2Date rozpoznanie formatu, więc żaden rodzaj nie ma wartości 0.
    ''' </summary>
    Public Enum Str2DateEnum
        yyyymmdd = 1
        ''' <summary>
        ''' The members from yymmdd to mmddyy follow on as 2 to 6.
        ''' </summary>
        yymmdd
        ddmmyyyy
        ddmmyy
        mmddyyyy
        mmddyy
    End Enum

    Public Enum pdSesjaApplicationId
        InsertGT = 1
    End Enum

    ''' <summary>
    ''' These members are numbered 0 to 21 in declaration order.
    ''' </summary>
    Public Enum EnumSlownikGT
        CechaKh
        CechaTw
        GrupaKh
        GrupaTw
        Kategoria
        FormaPlatnosci
        Rabat
        Personel
        Panstwo
        Region
        Branza
        CechaPr
        GrupaPr
        Wojewodztwo
        Gimna
        UrzadSkarbowy
        DzialPr
        StanowiskoPr
        ZestawPlacowy
        CenaSprzedazy
        KodKrajuPochodzeniaIntrastat
        PrzyczynaKorekty
    End Enum

    ''' <summary>
    ''' Rodzaje standardowe są poniżej 1, rozszerzone (pwp_Typ w pw_Pole) powyżej 0.
    ''' </summary>
    Public Enum PolaWlasneTypEnum
        StandardoweTowary = -2
        StandardoweKontrahenci = -1
        Tekst = 1
        Liczba = 2
        Kwota = 3
        Data = 4
        Flaga = 5
        Slownik = 6
        SQL = 7
    End Enum

    Public Class SlownikRezultat
        Public ID As Integer
        Public Nazwa As String
        Public AtribBool As Boolean
        Public AtribStr As String
        Public AtribInt As Integer
    End Class

    Public Class PolaWlasne
        Public ReadOnly IDPola As Integer
        Public ReadOnly NazwaPola As String
        Public ReadOnly KolumnaPola As String
        Public ReadOnly TypPola As Integer
        Public ReadOnly SelectPola As String
        Public ReadOnly SortSelect As Boolean

        ''' <summary>
        ''' Every field is ReadOnly, so this constructor is the only place they are set.
        ''' </summary>
        Public Sub New(ByVal ID As Integer, ByVal Nazwa As String, ByVal Kolumna As String, ByVal Typ As Integer, ByVal SqlSelect As String, ByVal Sortuj As Boolean)
            IDPola = ID : NazwaPola = Nazwa : KolumnaPola = Kolumna : TypPola = Typ : SelectPola = SqlSelect : SortSelect = Sortuj
        End Sub
    End Class

    ''' <summary>
    ''' Pairs each combo item with an integer ID kept at the same index in LIds, so an item's
    ''' position gives its ID.
    ''' </summary>
    Public Class ComboBoxData
        Private ReadOnly LCombo As ComboBox
        Private ReadOnly LIds As New List(Of Integer)

        Public Sub New(ByVal CmbBox As ComboBox)
            LCombo = CmbBox
            ' The combo is emptied so that item positions start at 0, in step with the empty LIds.
            ' Items added to the combo other than through Add would break this alignment.
            LCombo.Items.Clear()
        End Sub

        Public Sub Add(ByVal Tekst As String, ByVal ID As Integer)
            LCombo.Items.Add(Tekst)
            LIds.Add(ID)
        End Sub

        Public Sub SetSelectedID(ByVal ID As Integer)
            ' An ID that is not in the list gives IndexOf -1, which clears the selection. With
            ' duplicate IDs, the first matching item is selected.
            LCombo.SelectedIndex = LIds.IndexOf(ID)
        End Sub
    End Class

    ''' <summary>
    ''' As a Structure it is copied on assignment, so changing a copy leaves the original alone,
    ''' though both copies still refer to the same SqlConnection.
    ''' </summary>
    Public Structure StructBazaSQL_NonCOM
        Public SqlSrv As String
        Public SqlBaza As String
        Public SqlLogin As String
        Public SqlHaslo As String
        Public WinAuth As Boolean
        Public SqlConn As SqlConnection
        Public GTUserId As Integer
        Public GTUserNazwiskoImie As String
        Public GTUserHaslo As String
        Public GTUserHasloOdkodowane As String
        Public GTUserHasloOdkodowaneOK As Boolean
        Public GTNazwaPodmiotu As String
        Public Navireo As Boolean
    End Structure

End Class
