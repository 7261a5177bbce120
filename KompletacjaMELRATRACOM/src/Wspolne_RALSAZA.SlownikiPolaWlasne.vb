' Looks up dictionary entries and custom-field definitions in SQL Server tables through the shared
' helpers sql_Select and str2sqlQuot. PodajGTSlownik builds one lookup query per dictionary kind
' and matches a name while ignoring case and spaces. It returns the first match's ID, name and any
' extra attribute columns in a SlownikRezultat. The ListaPolPolWlasnych overloads build a list of
' PolaWlasne from two sources: the fixed header columns of the standard contractor or product
' fields, and rows of pw_Pole for the extended fields. ZnajdzWolnePoleWlasne scans the same
' sources and returns the name of the first unoccupied column.
Imports System.Data.SqlClient

Partial Public Class Wspolne_RALSAZA

    ''' <summary>
    ''' Sprawdzi czy słownik istnieje i zwróci (jeżeli jest) ID 
    ''' </summary>
    Public Shared Function PodajGTSlownik(ByVal Nazwa As String, _
                                          ByVal CoSzukac As EnumSlownikGT, _
                                          ByVal SqlDstCon As SqlClient.SqlConnection) _
                                                        As SlownikRezultat
        ' The defaults of ID -1 and an empty name mean "not found". They are returned unchanged
        ' when the query fails or matches nothing.
        Dim Rez As SlownikRezultat
        Rez = New SlownikRezultat()
        Dim tb As New DataTable
        Rez.ID = -1
        Rez.Nazwa = ""

        'pobierz słownik określony przez  CoSzukac dla słownika dla którego nazwa+nazwisko=Nazwa
        Dim sSQL As String
        ' Each branch picks a table and aliases its key and name to ID and Nazwa, plus any extra
        ' columns as AtrB, AtrS or AtrI. Every string ends with "=", and the quoted search value
        ' is appended after the Select. Both sides are trimmed, uppercased and stripped of spaces,
        ' so "Grupa A" matches "GRUPAA" or " grupa a ".
        Select Case CoSzukac
            Case EnumSlownikGT.CechaKh
                sSQL = "SELECT ckh_Id as ID, ckh_nazwa as Nazwa " + _
                    "FROM dbo.sl_CechaKh WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (ckh_nazwa))),' ','')="
            Case EnumSlownikGT.CechaTw
                sSQL = "SELECT ctw_Id as ID, ctw_nazwa as Nazwa " + _
                    "FROM dbo.sl_CechaTw WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (ctw_nazwa))),' ','')="
            Case EnumSlownikGT.GrupaKh
                sSQL = "SELECT grk_Id as ID, grk_nazwa as Nazwa " + _
                   "FROM dbo.sl_GrupaKh WHERE " + _
                   "REPLACE (UPPER (LTRIM (RTRIM (grk_nazwa))),' ','')="
            Case EnumSlownikGT.GrupaTw
                sSQL = "SELECT grt_Id as ID, grt_nazwa as Nazwa " + _
                    "FROM dbo.sl_GrupaTw WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (grt_nazwa))),' ','')="
            Case EnumSlownikGT.Kategoria
                sSQL = "SELECT kat_Id as ID, kat_nazwa as Nazwa " + _
                    "FROM dbo.sl_Kategoria WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (kat_nazwa))),' ','')="
            ' Forms of payment also return fp_Typ as AtrI. That is the only branch that fills
            ' AtribInt.
            Case EnumSlownikGT.FormaPlatnosci
                sSQL = "SELECT fp_Id as ID, fp_nazwa as Nazwa, fp_Typ as AtrI " + _
                    "FROM dbo.sl_FormaPlatnosci WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (fp_nazwa))),' ','')="
            Case EnumSlownikGT.Rabat
                sSQL = "SELECT rt_Id as ID, rt_nazwa as Nazwa " + _
                    "FROM dbo.sl_Rabat WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (rt_nazwa))),' ','')="
            ' The display name is surname, a space, then first name. The match accepts either
            ' order. For " Jan Kowalski " the search value becomes "JANKOWALSKI". It fails against
            ' uz_Nazwisko+uz_Imie ("KOWALSKIJAN") but hits uz_Imie+uz_Nazwisko. The second
            ' comparison is completed by the common append after the Select.
            Case EnumSlownikGT.Personel
                sSQL = "SELECT uz_Id as ID, " + _
                    "LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as Nazwa, " + _
                    "uz_Status as AtrB " + _
                    "FROM dbo.pd_uzytkownik WHERE " + _
                    "REPLACE (UPPER (uz_Nazwisko+uz_Imie),' ','')=" + _
                        str2sqlQuot(Nazwa.ToUpper.Trim.Replace(" ", ""), False) + _
                        " OR REPLACE (UPPER (uz_Imie+uz_Nazwisko),' ','')="
            ' Two extra country columns are returned, as AtrB and AtrS.
            Case EnumSlownikGT.Panstwo
                sSQL = "SELECT pa_Id As ID, pa_nazwa As Nazwa, pa_CzlonekUE as AtrB, pa_KodPanstwaUE as AtrS " & _
                    "FROM dbo.sl_Panstwo WHERE " & _
                    "REPLACE (UPPER (LTRIM (RTRIM (pa_nazwa))),' ','')="
            Case EnumSlownikGT.Region
                sSQL = "SELECT reg_id as ID, reg_Nazwa as Nazwa " + _
                    "FROM dbo.sl_CrmRegion WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (reg_nazwa))),' ','')="
            Case EnumSlownikGT.Branza
                sSQL = "SELECT bra_id as ID, bra_Nazwa as Nazwa " + _
                    "FROM dbo.sl_CrmBranza WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (bra_nazwa))),' ','')="
            Case EnumSlownikGT.CechaPr
                sSQL = "SELECT cpr_Id as ID, cpr_nazwa as Nazwa FROM dbo.sl_CechaPr   WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (cpr_nazwa))),' ','')="
            Case EnumSlownikGT.GrupaPr
                sSQL = "SELECT grp_Id as ID, grp_nazwa as Nazwa FROM dbo.sl_GrupaPrac WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (grp_nazwa))),' ','')="
            Case EnumSlownikGT.Wojewodztwo
                sSQL = "SELECT woj_Id as ID, woj_nazwa as Nazwa FROM dbo.sl_Wojewodztwo WHERE " + _
                                    "REPLACE (UPPER (LTRIM (RTRIM (woj_nazwa))),' ','')="
            Case EnumSlownikGT.Gimna
                sSQL = "SELECT gm_Id as ID, gm_nazwa as Nazwa FROM dbo.sl_Gmina WHERE " + _
                                    "REPLACE (UPPER (LTRIM (RTRIM (gm_nazwa))),' ','')="

            ' Only rows of dbo.adr__Ewid with adr_TypAdresu=5 are searched. The ID returned is
            ' adr_IdObiektu, not the address row's own key.
            Case EnumSlownikGT.UrzadSkarbowy
                sSQL = "SELECT adr_IdObiektu as ID, adr_Nazwa as Nazwa " + _
                "FROM dbo.adr__Ewid WHERE adr_TypAdresu=5 AND " + _
                "REPLACE (UPPER (LTRIM (RTRIM (adr_nazwa))),' ','')="
            Case EnumSlownikGT.DzialPr
                sSQL = "SELECT dzi_Id as ID, dzi_Nazwa as Nazwa FROM dbo.sl_Dzial WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (dzi_nazwa))),' ','')="
            Case EnumSlownikGT.StanowiskoPr
                sSQL = "SELECT stn_Id as ID, stn_Nazwa as Nazwa FROM dbo.sl_Stanowisko WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (stn_nazwa))),' ','')="
            Case EnumSlownikGT.ZestawPlacowy
                sSQL = "SELECT zpl_Id as ID, zpl_Nazwa as Nazwa FROM dbo.plb_SzablonZP WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (zpl_nazwa))),' ','')="
            ' Price levels come from a view, with WALUTA exposed as AtrS.
            Case EnumSlownikGT.CenaSprzedazy
                sSQL = "SELECT IDENT as ID, NAZWA as Nazwa, WALUTA as AtrS FROM dbo.vwPoziomyCenWaluty WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (NAZWA))),' ','')="
            ' A country of origin matches on either its name or its code. The code comparison gets
            ' its value from the common append below.
            Case EnumSlownikGT.KodKrajuPochodzeniaIntrastat
                sSQL = "SELECT krp_Id as ID, krp_Nazwa as Nazwa, krp_Kod as AtrS FROM dbo.sl_KrajPochodzenia WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (krp_Nazwa))),' ','')=" + _
                        str2sqlQuot(Nazwa.ToUpper.Trim.Replace(" ", ""), False) + _
                        " OR REPLACE (UPPER (LTRIM (RTRIM (krp_Kod))),' ','')="
            Case EnumSlownikGT.PrzyczynaKorekty
                sSQL = "SELECT pkr_Id as ID, pkr_Nazwa as Nazwa FROM dbo.sl_PrzyczynaKorekty WHERE " + _
                    "REPLACE (UPPER (LTRIM (RTRIM (pkr_nazwa))),' ','')="
            ' An unmapped kind still produces complete SQL after the append, with no table. Any
            ' row it returns carries ID -1 and an empty name.
            Case Else
                sSQL = "SELECT -1 as ID, '' as Nazwa WHERE ''="
                'mamy problem
        End Select
        ' This single append supplies the right-hand side for every branch, including the second
        ' half of the OR in the two-clause branches.
        sSQL += str2sqlQuot(Nazwa.ToUpper.Trim.Replace(" ", ""), False)

        ' On failure the attribute fields are never assigned here, so they keep whatever
        ' SlownikRezultat starts with.
        If Not sql_Select(SqlDstCon, True, tb, sSQL, "Błąd sprawdzania danych", Nothing, 1500, Nothing) Then
            Return Rez
        End If
        ' If normalisation makes several rows equal, only the first row returned is used.
        If tb.Rows.Count > 0 Then
            Rez.ID = tb.Rows(0).Item("ID")
            Rez.Nazwa = tb.Rows(0).Item("Nazwa")

            ' The attribute defaults are set first, so each one that is absent from this query
            ' keeps its neutral value.
            Rez.AtribBool = False
            Rez.AtribStr = ""
            Rez.AtribInt = -1999999999
            ' Each attribute read sits in its own Try because most queries lack that column.
            ' Reading a missing column throws, the error is swallowed and the default stays. A
            ' DBNull also keeps the default. For Personel only AtribBool can change, while
            ' AtribStr stays "" and AtribInt stays -1999999999.
            Try
                If Not IsDBNull(tb.Rows(0).Item("AtrB")) Then Rez.AtribBool = tb.Rows(0).Item("AtrB")
            Catch excp As Exception
            End Try
            Try
                If Not IsDBNull(tb.Rows(0).Item("AtrS")) Then Rez.AtribStr = tb.Rows(0).Item("AtrS")
            Catch excp As Exception
            End Try
            Try
                If Not IsDBNull(tb.Rows(0).Item("AtrI")) Then Rez.AtribInt = tb.Rows(0).Item("AtrI")
            Catch excp As Exception
            End Try
        End If
        Return Rez
    End Function

    ''' <summary>
    ''' This overload wraps the single extended kind in a one-element array and delegates to the
    ''' array overload.
    ''' </summary>
    Public Shared Function ListaPolPolWlasnych(ByVal SQLConnection As SqlClient.SqlConnection, _
                                               ByVal RodzajPolaWlasnegoStandardowego As PolaWlasneTypEnum, _
                                               ByVal RodzajPolaWlasnegoRozszerzonego As PolaWlasneTypEnum, _
                                               ByVal TypObiektu As Integer, _
                                               Optional ByVal NazwaBrakObslugi As String = "", _
                                               Optional ByVal trans As SqlClient.SqlTransaction = Nothing) As List(Of PolaWlasne)
        Return ListaPolPolWlasnych(SQLConnection, RodzajPolaWlasnegoStandardowego, New PolaWlasneTypEnum() {RodzajPolaWlasnegoRozszerzonego}, TypObiektu, NazwaBrakObslugi, trans)
    End Function
    Public Shared Function ListaPolPolWlasnych(ByVal SQLConnection As SqlClient.SqlConnection, _
                                               ByVal RodzajPolaWlasnegoStandardowego As PolaWlasneTypEnum, _
                                               ByVal RodzajPolaWlasnegoRozszerzonego() As PolaWlasneTypEnum, _
                                               ByVal TypObiektu As Integer, _
                                               Optional ByVal NazwaBrakObslugi As String = "", _
                                               Optional ByVal trans As SqlClient.SqlTransaction = Nothing) As List(Of PolaWlasne)
        Dim ListaPlWl As New List(Of PolaWlasne)
        Dim RodzajPolaRozszerzony As String = ""
        'Nazwa pustej pozycji, która ma być pierwsza na liście
        If Not String.IsNullOrEmpty(NazwaBrakObslugi) Then
            ListaPlWl.Add(New PolaWlasne(0, NazwaBrakObslugi, "''", 0, "", True))
        End If

        Dim tb As New DataTable
        Dim DodajeSPod As String = ""


        ' Standard fields are read only for the contractor or product kinds. Any other value skips
        ' straight to the extended block.
        If RodzajPolaWlasnegoStandardowego = PolaWlasneTypEnum.StandardoweKontrahenci Or _
            RodzajPolaWlasnegoStandardowego = PolaWlasneTypEnum.StandardoweTowary _
             Then
            Dim sSqlStand As String
            Dim BazaPolWlasStand As String
            Select Case RodzajPolaWlasnegoStandardowego
                Case PolaWlasneTypEnum.StandardoweKontrahenci
                    'POla własne standardowe kontrahenta
                    BazaPolWlasStand = "khp_Nazwa"
                    DodajeSPod = "kh_Pole"
                    ' kh_parametrG holds a single row with eight header-name columns. Columns are
                    ' later addressed as the base name plus a number, for example khp_Nazwa1
                    ' through khp_Nazwa8.
                    sSqlStand = "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 FROM kh_parametrG"
                Case PolaWlasneTypEnum.StandardoweTowary
                    'POla własne standardowe towaru
                    sSqlStand = "SELECT twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8 FROM tw_parametr"
                    BazaPolWlasStand = "twp_Nazwa"
                    DodajeSPod = "tw_Pole"

                Case Else
                    sSqlStand = ""
                    BazaPolWlasStand = ""
                    DodajeSPod = ""
            End Select
            If sSqlStand.Length > 0 Then
                If sql_Select(SQLConnection, True, tb, sSqlStand, "Błąd sprawdzania wolnych pól własnych", trans, 1500, Nothing) Then
                    If tb.Rows.Count > 0 Then
                        ' Each non-blank header becomes an entry numbered 1 to 8, with the
                        ' matching data column name. For example, khp_Nazwa3 = "Kolor" yields (3,
                        ' "Kolor", "kh_Pole3", StandardoweKontrahenci, "", True). Blank or null
                        ' headers are skipped, so the numbers can have gaps.
                        For NrPolStand As Integer = 1 To 8
                            If Not IsDBNull(tb.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString())) AndAlso _
                                tb.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()).ToString.Trim().Length > 0 AndAlso _
                                Not String.IsNullOrEmpty(tb.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()).ToString.Trim()) Then
                                ListaPlWl.Add(New PolaWlasne(NrPolStand, _
                                                             tb.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()), _
                                                             DodajeSPod + NrPolStand.ToString(), _
                                                             RodzajPolaWlasnegoStandardowego, _
                                                             "", _
                                                             True))
                            End If
                        Next
                    End If
                End If
            End If
        End If


        ' Extended fields are queried only when at least one kind is passed and TypObiektu is
        ' negative.
        If RodzajPolaWlasnegoRozszerzonego.Length > 0 AndAlso _
            TypObiektu < 0 Then

            ' Kinds are joined into a comma list for the IN clause, and those with a value of zero
            ' or less are skipped. For example, kinds 3 and 5 give "3,5". If none is positive, no
            ' query runs.
            For Each RodzajPolaWlasnegoRozsz As PolaWlasneTypEnum In RodzajPolaWlasnegoRozszerzonego
                If RodzajPolaWlasnegoRozsz > 0 Then
                    RodzajPolaRozszerzony += _
                            If(RodzajPolaRozszerzony.Length > 0, ",", "") + CInt(RodzajPolaWlasnegoRozsz).ToString
                End If
            Next
            If RodzajPolaRozszerzony.Length > 0 Then
                'POla własne zdefiniowane u klienta
                Dim S_SQL As String
                ' pwp_id is negated, so extended entries have negative IDs, unlike the standard
                ' entries 1 to 8 and the placeholder 0. In pwp_Select, @ID is replaced with -1 and
                ' the WHERE fragment is appended, and the result is trimmed. A null pwp_SortSelect
                ' becomes true.
                S_SQL = "SELECT pwp_id*-1 as pwp_id, pwp_Pole, pwp_Nazwa, " +
                    "LTRIM (RTRIM (REPLACE (ISNULL (pwp_Select,''),'@ID','-1')+' '+ISNULL (pwp_SelectWhere,''))) as pwp_Select, " +
                    "ISNULL (pwp_SortSelect,CAST (1 as bit)) as pwp_SortSelect, " +
                    "pwp_Typ " +
                    "FROM dbo.pw_Pole WHERE " +
                    "pwp_TypObiektu=" + TypObiektu.ToString() + " AND pwp_Typ IN (" + RodzajPolaRozszerzony + ") " +
                    "ORDER BY pwp_Nazwa"
                If sql_Select(SQLConnection, True, tb, S_SQL, "Błąd odczytu pól własnych rozszerzonych", trans, 1500, Nothing) AndAlso _
                    tb.Rows.Count > 0 Then
                    ' Extended entries are appended in pwp_Nazwa order, after the placeholder and
                    ' the standard entries.
                    For Each PolWW As DataRow In tb.Rows
                        ListaPlWl.Add(New PolaWlasne( _
                            PolWW.Item("pwp_id"), _
                            PolWW.Item("pwp_Nazwa"), _
                             PolWW.Item("pwp_Pole"), PolWW.Item("pwp_Typ"), _
                             PolWW.Item("pwp_Select"), _
                             PolWW.Item("pwp_SortSelect")))
                    Next
                End If
            End If
        End If

        Return ListaPlWl
    End Function

    ''' <summary>
    ''' Returns the name of the first unused column for the given kind, or an empty string when none
    ''' is found.
    ''' </summary>
    Public Shared Function ZnajdzWolnePoleWlasne(ByVal SQLConnection As SqlClient.SqlConnection, _
                                                 ByVal RodzajPolaWlasnego As PolaWlasneTypEnum, _
                                                 ByVal TypObiektu() As Integer, _
                                                 Optional ByVal trans As SqlClient.SqlTransaction = Nothing) As String
        ' This stays empty when the kind has no column prefix, every slot is taken or the lookup
        ' fails.
        Dim NazwaKolUzyPol As String = ""
        Dim DodajeSPod As String = ""
        Dim tb_POL As New DataTable
        If RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweKontrahenci Or _
            RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweTowary _
             Then
            'nazwa nagłówka tabeli PW
            Dim sSqlStand As String
            Dim BazaPolWlasStand As String
            Select Case RodzajPolaWlasnego
                Case PolaWlasneTypEnum.StandardoweKontrahenci
                    'POla własne standardowe kontrahenta
                    BazaPolWlasStand = "khp_Nazwa"
                    DodajeSPod = "kh_Pole"
                    sSqlStand = "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 from kh_parametrG"
                Case PolaWlasneTypEnum.StandardoweTowary
                    'POla własne standardowe towaru
                    sSqlStand = "SELECT twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8 from tw_parametr"
                    BazaPolWlasStand = "twp_Nazwa"
                    DodajeSPod = "tw_Pole"

                Case Else
                    sSqlStand = ""
                    BazaPolWlasStand = ""
                    DodajeSPod = ""
            End Select
            If sSqlStand.Length > 0 Then
                If sql_Select(SQLConnection, True, tb_POL, sSqlStand, "Błąd sprawdzania wolnych pól własnych", trans, 1500, Nothing) Then
                    If tb_POL.Rows.Count > 0 Then
                        'szukam pierwszego wolnego pola standardowego nadaje sie tylko w przypadku tekst
                        For NrPolStand As Integer = 1 To 8
                            If (IsDBNull(tb_POL.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()))) OrElse _
                                (tb_POL.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()).ToString.Trim().Length = 0) OrElse _
                                (String.IsNullOrEmpty(tb_POL.Rows(0).Item(BazaPolWlasStand + NrPolStand.ToString()).ToString.Trim())) Then
                                NazwaKolUzyPol = BazaPolWlasStand + NrPolStand.ToString()
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        Else

            Dim CzyPustePole As Boolean = False
            Dim sSqlPW As String
            Dim NazwaKolumny As String
            ' Each extended kind maps to a column prefix in which its values are stored. SQL and
            ' Slownik share pwd_Fk. Any other kind leaves the prefix empty and skips the search.
            Select Case RodzajPolaWlasnego
                Case PolaWlasneTypEnum.SQL
                    DodajeSPod = "pwd_Fk"
                Case PolaWlasneTypEnum.Slownik
                    DodajeSPod = "pwd_Fk"
                Case PolaWlasneTypEnum.Tekst
                    DodajeSPod = "pwd_Tekst"
                Case PolaWlasneTypEnum.Data
                    DodajeSPod = "pwd_Data"
                Case PolaWlasneTypEnum.Flaga
                    DodajeSPod = "pwd_Flaga"
                Case PolaWlasneTypEnum.Kwota
                    DodajeSPod = "pwd_Kwota"
                Case PolaWlasneTypEnum.Liczba
                    DodajeSPod = "pwd_Liczba"
                Case Else
                    DodajeSPod = ""
            End Select

            If DodajeSPod.Length > 0 Then
                sSqlPW = ""
                ' The object types become a comma list for the IN clause, for example {1, 2} gives
                ' "1,2".
                For Each TypObiek As Integer In TypObiektu
                    sSqlPW += If(sSqlPW.Length > 0, ",", "") + TypObiek.ToString
                Next
                CzyPustePole = True
                ' There are ten slots per prefix, numbered with two digits. For example, Kwota
                ' slot 7 is "pwd_Kwota07".
                For NumerPola As Integer = 1 To 10
                    NazwaKolumny = DodajeSPod + NumerPola.ToString("00")
                    ' This looks for any definition that already uses this column for one of the
                    ' object types with the same pwp_Typ. Each call's result is passed as the
                    ' second argument of the next call.
                    CzyPustePole = sql_Select(SQLConnection, CzyPustePole, tb_POL, _
                                                "SELECT * FROM dbo.pw_Pole WHERE " +
                                               "pwp_Pole=" + str2sqlQuot(NazwaKolumny, False) +
                                                " AND pwp_TypObiektu IN (" + sSqlPW + ")" +
                                                " AND pwp_Typ=" + CInt(RodzajPolaWlasnego).ToString(), _
                                               "Błąd odczytu danych pola własnego", _
                                               trans, 1500, Nothing)
                    ' A slot is free when the query succeeded and found no definition. The first
                    ' free slot ends the search.
                    If CzyPustePole AndAlso _
                            tb_POL.Rows.Count = 0 Then
                        ' Sprawdzić czy mamy puste pole
                        NazwaKolUzyPol = NazwaKolumny
                        Exit For
                    End If
                Next
            End If
        End If
        ' The result is either a header column name (standard kinds), a pwd_ column name (extended
        ' kinds) or an empty string.
        Return NazwaKolUzyPol
    End Function

End Class
