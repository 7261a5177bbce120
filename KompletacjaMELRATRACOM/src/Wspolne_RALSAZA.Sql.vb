Imports System.Data.SqlClient

Partial Public Class Wspolne_RALSAZA


    ''' <summary>
    ''' Lists the computers using the named database, judged from session host names in
    ''' master.dbo.sysprocesses. The result is a header line followed by one line per distinct host
    ''' name. If the query fails, an error text is appended after the header instead.
    ''' </summary>
    Public Shared Function lic_Sfera_MELRATRA_Wykorzystane(ByVal myconnection As SqlConnection, ByVal db As String) As String
        lic_Sfera_MELRATRA_Wykorzystane = "Licencje sfery wykorzystane na komputerach: " & NewLine()
        Dim sqlSelectans2 As String
        Dim dSET_temp As New DataTable
        ' The computer name is the text between the first '@' and the first '#' in the trimmed
        ' host name. prgid is up to ten characters after the first '%', and it is selected but not
        ' used below.
        sqlSelectans2 = "SELECT SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('@',LTRIM (RTRIM (hostname)))+1,CHARINDEX ('#',LTRIM (RTRIM (hostname)))-CHARINDEX ('@',LTRIM (RTRIM (hostname)))-1) as 'komputer', "
        sqlSelectans2 = sqlSelectans2 & "SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('%',LTRIM (RTRIM (hostname)))+1,10) as prgid "
        ' Only sessions on the database named db are counted, and only those whose trimmed host
        ' name is longer than 40 characters and ends in '%31'. GROUP BY hostname gives one row per
        ' distinct host name, so two host names with the same computer part list that computer
        ' twice. db passes through str2sql because it sits inside a quoted literal.
        sqlSelectans2 = sqlSelectans2 & "FROM master.dbo.sysprocesses WHERE dbid=db_id('" & str2sql(db) & "') AND LEN (LTRIM (RTRIM (hostname)))>40 AND RIGHT (RTRIM (hostname),3)='%31' GROUP BY hostname"

        If Wspolne_RALSAZA.sql_Select(myconnection, True, dSET_temp, sqlSelectans2, "Błąd sprawdzania licencji Sfery") Then
            For Each row2 As DataRow In dSET_temp.Rows
                lic_Sfera_MELRATRA_Wykorzystane += row2.Item("komputer") & NewLine()
            Next
        Else
            lic_Sfera_MELRATRA_Wykorzystane += "Błąd pobierania danych o licencji"
        End If
    End Function

    ''' <summary>
    ''' Builds a random string of Dlugosc characters drawn from the 62 digits and ASCII letters in
    ''' s. A Dlugosc of 0 gives "".
    ''' </summary>
    Public Shared Function LosoweHaslo(ByVal Dlugosc As Byte) As String
        LosoweHaslo = ""
        Dim rnd As New System.Security.Cryptography.RNGCryptoServiceProvider()
        Dim bufor(3) As Byte

        Dim s As String

        s = "1234567890abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        For many As Byte = 1 To Dlugosc
            ' Each character takes four fresh random bytes, read as an unsigned 32-bit number and
            ' reduced modulo 62 to an index into s. For example, a value of 125 gives 125 mod 62 =
            ' 1, which is the character "2".
            rnd.GetBytes(bufor)
            LosoweHaslo += s.Substring(CInt(BitConverter.ToUInt32(bufor, 0) Mod CUInt(s.Length)), 1)
        Next
        rnd.Dispose()
    End Function

    Public Shared Function ip_adress_return() As String
        ip_adress_return = ""
        For Each ni As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If ni.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                For Each ip As Net.NetworkInformation.UnicastIPAddressInformation In ni.GetIPProperties().UnicastAddresses
                    If ip.Address.ToString <> "127.0.0.1" Then
                        If Not (String.IsNullOrEmpty(ip_adress_return)) Then
                            ip_adress_return += ", "
                        End If
                        ip_adress_return += ip.Address.ToString
                    End If
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Reads one column of the first row of a query into Wynik. Like the other sql_ helpers here,
    ''' it takes the result of the previous step as DotychczasowyWynik and returns it. When that is
    ''' False, nothing runs and False comes back, so a chain of calls stops after the first failure.
    ''' </summary>
    Public Shared Function sql_Select_Value(ByVal myConnection As SqlConnection, _
                                            ByVal DotychczasowyWynik As Boolean, _
                                            ByRef Wynik As Object, _
                                            ByVal SqlSelect As String, _
                                            ByVal Pole As String, _
                                            Optional ByVal BladOpis As String = "Błąd odczytu danych z bazy SQL.", _
                                            Optional ByVal Trans As SqlTransaction = Nothing, _
                                            Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim daT As SqlDataAdapter = Nothing
        Dim dtT As New DataTable
        ' A missing connection gives False without any report.
        If myConnection Is Nothing Then
            sql_Select_Value = False
        Else
            ' A non-empty description gets a leading "~" if it lacks one before it is passed to
            ' blad. Passing Nothing suppresses the report, but a failure still returns False.
            If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
                BladOpis = "~" & BladOpis
            End If
            If DotychczasowyWynik Then
                Try
                    If myConnection.State <> ConnectionState.Open Then myConnection.Open()
                    daT = New SqlDataAdapter(SqlSelect, myConnection)
                    daT.SelectCommand.CommandTimeout = TimeOutSec
                    If Trans IsNot Nothing Then daT.SelectCommand.Transaction = Trans
                    daT.Fill(dtT)
                    ' Wynik keeps whatever the caller put in it when there are no rows or the
                    ' value is DBNull, so the caller should preset a default. A Pole that is not
                    ' in the result throws, and that is reported as a failure.
                    If dtT.Rows.Count > 0 Then
                        If Not (IsDBNull(dtT.Rows(0).Item(Pole))) Then
                            Wynik = dtT.Rows(0).Item(Pole)
                        End If
                    End If
                    daT.Dispose()
                Catch ex As Exception
                    If BladOpis IsNot Nothing Then
                        blad(BladOpis, ex, Nothing, Nothing)
                    End If
                    DotychczasowyWynik = False
                End Try
            End If
            Return DotychczasowyWynik
        End If
    End Function

    ''' <summary>
    ''' Runs a query and hands back its rows through DataTbl, with the same DotychczasowyWynik
    ''' chaining as sql_Select_Value.
    ''' </summary>
    Public Shared Function sql_Select(ByVal myConnection As SqlConnection, _
                                      ByVal DotychczasowyWynik As Boolean, _
                                      ByRef DataTbl As DataTable, _
                                      ByVal SqlSelect As String, _
                                      Optional ByVal BladOpis As String = "Błąd odczytu danych z bazy SQL.", _
                                      Optional ByVal Trans As SqlTransaction = Nothing, _
                                      Optional ByVal TimeOutSec As Integer = 1500, _
                                      Optional ByVal SqlParams() As SqlParameter = Nothing) As Boolean
        Dim daT As SqlDataAdapter = Nothing
        Dim dtT As New DataTable

        If myConnection Is Nothing Then
            sql_Select = False
        Else
            If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
                BladOpis = "~" & BladOpis
            End If
            If DotychczasowyWynik Then
                Try
                    ' The caller's table is emptied first, so after a failed query it holds no
                    ' rows or columns rather than earlier data. A DataTbl of Nothing throws here
                    ' and yields False.
                    DataTbl.PrimaryKey = Nothing
                    DataTbl.Clear()
                    DataTbl.Rows.Clear()
                    DataTbl.Columns.Clear()

                    If myConnection.State <> ConnectionState.Open Then myConnection.Open()
                    daT = New SqlDataAdapter(SqlSelect, myConnection)
                    daT.SelectCommand.CommandTimeout = TimeOutSec
                    ' An ADO.NET parameter can belong to only one command's collection at a time.
                    ' Reusing the same parameter objects in a later call therefore needs fresh
                    ' copies, such as those CopySqlParameters makes.
                    If SqlParams IsNot Nothing Then daT.SelectCommand.Parameters.AddRange(SqlParams)
                    If Trans IsNot Nothing Then daT.SelectCommand.Transaction = Trans
                    daT.Fill(dtT)
                    ' DataTbl is replaced by the newly filled table rather than filled in place,
                    ' so other references to the old table do not see the new rows.
                    DataTbl = dtT
                Catch ex As Exception
                    If BladOpis IsNot Nothing Then
                        blad(BladOpis, ex, Nothing, Nothing)
                    End If
                    DotychczasowyWynik = False
                End Try
                If daT IsNot Nothing Then daT.Dispose()
            End If
            Return DotychczasowyWynik
        End If

    End Function

    ''' <summary>
    ''' Returns the column names of a user table as a comma-separated list, e.g. "id,nazwa,cena", by
    ''' selecting zero rows from it. The result is "" when the table does not exist, the query fails
    ''' or no columns come back.
    ''' </summary>
    Public Shared Function sql_ListaPolDoSQLaDB(ByVal mySQLConn As SqlConnection, ByVal NazwaTabeli As String, ByVal BazaDanych As String, Optional ByVal KontekstTabeli As String = "dbo", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal NazwaTabeliZdbo As Boolean = False) As String
        Dim sql_ListaPolDoSQLaDB_Wynik As String = ""
        Dim dSET As New DataTable

        ' The IF EXISTS guard skips the SELECT for a missing table, so no result set and no
        ' columns come back. Errors are not reported, because BladOpis is Nothing.
        If sql_Select(mySQLConn, True, dSET, "if exists (select * from [" & BazaDanych & "].dbo.sysobjects where id = object_id('[" & BazaDanych & "].[" & KontekstTabeli & "].[" & NazwaTabeli & "]') and xtype = 'U') SELECT * FROM [" & BazaDanych & "].[" & KontekstTabeli & "].[" & NazwaTabeli & "] WHERE 1=0", Nothing, trans) Then
            For Each cel As DataColumn In dSET.Columns
                sql_ListaPolDoSQLaDB_Wynik += If(String.IsNullOrEmpty(sql_ListaPolDoSQLaDB_Wynik), "", ",") & cel.ColumnName
            Next
        End If
        dSET.Dispose()

        sql_ListaPolDoSQLaDB = sql_ListaPolDoSQLaDB_Wynik
    End Function

    ''' <summary>
    ''' Same as sql_ListaPolDoSQLaDB, but always looks in the dbo schema of the connection's current
    ''' database.
    ''' </summary>
    Public Shared Function sql_ListaPolDoSQLa(ByVal mySQLConn As SqlConnection, ByVal NazwaTabeli As String, Optional ByVal trans As SqlTransaction = Nothing) As String
        Dim sql_ListaPolDoSQLa_Wynik As String = ""
        Dim dSET As New DataTable

        If sql_Select(mySQLConn, True, dSET, "if exists (select * from [" & mySQLConn.Database & "].dbo.sysobjects where id = object_id('[" & mySQLConn.Database & "].[dbo].[" & NazwaTabeli & "]') and xtype = 'U') SELECT * FROM [dbo].[" & NazwaTabeli & "] WHERE 1=0", Nothing, trans) Then
            For Each cel As DataColumn In dSET.Columns
                sql_ListaPolDoSQLa_Wynik += If(String.IsNullOrEmpty(sql_ListaPolDoSQLa_Wynik), "", ",") & cel.ColumnName
            Next
        End If
        dSET.Dispose()

        sql_ListaPolDoSQLa = sql_ListaPolDoSQLa_Wynik
    End Function

    ''' <summary>
    ''' Runs several statements in order on one command, with the DotychczasowyWynik chaining.
    ''' Entries that are Nothing or blank are skipped, and an empty array runs nothing and returns
    ''' the incoming result.
    ''' </summary>
    Public Shared Function sql_Exec(ByVal MyConn As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByVal SqlSelect() As String, Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal SqlParams() As SqlParameter = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim SqlCmd As New SqlCommand

        If MyConn Is Nothing Then
            sql_Exec = False
        Else
            If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
                BladOpis = "~" & BladOpis
            End If
            If DotychczasowyWynik Then
                Try
                    If MyConn.State <> ConnectionState.Open Then MyConn.Open()
                    SqlCmd.Connection = MyConn
                    SqlCmd.CommandTimeout = TimeOutSec
                    SqlCmd.CommandType = CommandType.Text
                    ' The same parameters serve every statement in the array.
                    If SqlParams IsNot Nothing Then SqlCmd.Parameters.AddRange(SqlParams)
                    If trans IsNot Nothing Then SqlCmd.Transaction = trans
                    ' Execution stops at the first statement that throws. Statements before it
                    ' have already run, and only a caller's transaction can undo them.
                    For wl As Integer = 0 To SqlSelect.Length - 1
                        If Not (IsNothing(SqlSelect(wl))) AndAlso Not (String.IsNullOrEmpty(SqlSelect(wl).Trim)) Then
                            SqlCmd.CommandText = SqlSelect(wl).Trim
                            SqlCmd.ExecuteNonQuery()
                        End If
                    Next
                Catch ex As Exception
                    If BladOpis IsNot Nothing Then
                        blad(BladOpis, ex, Nothing, Nothing)
                    End If
                    DotychczasowyWynik = False
                End Try
                SqlCmd.Dispose()
            End If
            Return DotychczasowyWynik
        End If
    End Function

    ''' <summary>
    ''' Single-statement form of sql_Exec. A blank statement runs nothing and still returns the
    ''' incoming result.
    ''' </summary>
    Public Shared Function sql_Exec(ByVal MyConn As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByVal SqlSelect As String, Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal SqlParams() As SqlParameter = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim SqlCmd As New SqlCommand

        If MyConn Is Nothing Then
            sql_Exec = False
        Else
            If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
                BladOpis = "~" & BladOpis
            End If
            If DotychczasowyWynik Then
                Try
                    If MyConn.State <> ConnectionState.Open Then MyConn.Open()
                    SqlCmd.Connection = MyConn
                    SqlCmd.CommandTimeout = TimeOutSec
                    SqlCmd.CommandType = CommandType.Text
                    If SqlParams IsNot Nothing Then SqlCmd.Parameters.AddRange(SqlParams)
                    If trans IsNot Nothing Then SqlCmd.Transaction = trans
                    If Not (String.IsNullOrEmpty(SqlSelect.Trim)) Then
                        SqlCmd.CommandText = SqlSelect.Trim
                        SqlCmd.ExecuteNonQuery()
                    End If
                Catch ex As Exception
                    If BladOpis IsNot Nothing Then
                        blad(BladOpis, ex, Nothing, Nothing)
                    End If
                    DotychczasowyWynik = False
                End Try
                SqlCmd.Dispose()
            End If
            Return DotychczasowyWynik
        End If
    End Function

    ''' <summary>
    ''' Runs an INSERT and returns the identity of the inserted row in DodaneId. DodaneId is -1
    ''' whenever nothing was inserted or the step fails. Nazwa_Pola_ID must name the ID column.
    ''' </summary>
    Public Shared Function sql_Insert_ID_Identity(ByVal MyConn As SqlConnection, _
                                                  ByVal DotychczasowyWynik As Boolean, _
                                                  ByRef DodaneId As Integer, _
                                                  ByVal Nazwa_Pola_ID As String, _
                                                  ByVal SqlSelect As String, _
                                                  Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL Insert", _
                                                  Optional ByVal trans As SqlTransaction = Nothing, _
                                                  Optional ByVal SqlParams() As SqlParameter = Nothing) As Boolean
        Dim SqlCmd As New SqlCommand, Insert_ID As SqlDataReader
        sql_Insert_ID_Identity = DotychczasowyWynik
        DodaneId = -1
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If

        If sql_Insert_ID_Identity Then
            ' The statement is wrapped in a batch. A table variable is declared, an OUTPUT clause
            ' copies Inserted.<Nazwa_Pola_ID> into it, and a final SELECT returns its rows.
            Dim sqlWynik As String = "DECLARE @tmp_ralsaza_Inserted_tbl TABLE (ID INT)" & NewLine()
            ' OUTPUT trafia tylko przed pierwsze słowo VALUES albo SELECT (bez względu na wielkość liter).
            Dim Wstaw As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(SqlSelect, "\b(VALUES|SELECT)\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Wstaw.Success Then
                ' Take "INSERT INTO t (a) VALUES (1)" with the ID column id. The text becomes
                ' "INSERT INTO t (a)  OUTPUT Inserted.id INTO @tmp_ralsaza_Inserted_tbl VALUES
                ' (1)".
                sqlWynik += SqlSelect.Insert(Wstaw.Index, " OUTPUT Inserted." & Nazwa_Pola_ID & " INTO @tmp_ralsaza_Inserted_tbl ") & NewLine()
                sqlWynik += "SELECT ID FROM @tmp_ralsaza_Inserted_tbl"

                Try
                    If MyConn.State <> ConnectionState.Open Then MyConn.Open()
                    SqlCmd.Connection = MyConn
                    SqlCmd.CommandTimeout = 1500
                    SqlCmd.CommandType = CommandType.Text
                    If SqlParams IsNot Nothing Then SqlCmd.Parameters.AddRange(SqlParams)
                    If trans IsNot Nothing Then SqlCmd.Transaction = trans
                    If Not (String.IsNullOrEmpty(SqlSelect.Trim)) Then
                        SqlCmd.CommandText = sqlWynik.Trim
                        Insert_ID = SqlCmd.ExecuteReader
                        ' When several rows are inserted, every returned ID is read, and DodaneId
                        ' ends with the last one.
                        While Insert_ID.Read
                            DodaneId = Insert_ID.GetInt32(0)
                        End While
                        Insert_ID.Close()
                    End If

                Catch ex As Exception
                    blad(BladOpis, ex, Nothing, Nothing)
                    sql_Insert_ID_Identity = False
                End Try
            Else
                ' Without VALUES or SELECT, no OUTPUT clause can be placed, so the step fails at
                ' once and blad is called without an exception.
                blad(BladOpis, Nothing, Nothing, Nothing) : sql_Insert_ID_Identity = False
            End If
        End If
        SqlCmd.Dispose()
    End Function

    Public Shared Function tbl_insIdent_max_id(ByVal myconn As SqlConnection, ByVal tabela As String, ByVal ile As Integer, Optional ByVal trans As SqlTransaction = Nothing) As Integer
        Dim myCommand As SqlCommand = New SqlCommand
        Dim myData As DataTable = New DataTable
        tbl_insIdent_max_id = 0

        ' A new row starts with ido_wartosc 1 and ido_minIdValue 0. If this check itself fails,
        ' the procedure is still called.
        If sql_Select(myconn, True, myData, "SELECT ido_nazwa FROM [dbo].[ins_ident] WHERE ido_nazwa='" & str2sql(tabela.Trim) & "'", "Błąd sprawdzania istnienia wpisu w tabeli ID", trans) Then
            If myData.Rows.Count = 0 Then
                Dim sqly As String = "INSERT INTO [dbo].[ins_ident] (ido_wartosc, ido_nazwa, ido_minIdValue) VALUES (1, '" & str2sql(tabela.Trim) & "', 0)"
                If Not (sql_Exec(myconn, True, sqly, "Błąd dodawania tabeli do ins_ident", trans)) Then
                    Return -1
                End If
            End If
        End If


        ' The connection is not opened here; the sql_Select call above opens it if it was closed.
        Try
            myCommand.Connection = myconn
            myCommand.CommandTimeout = 1000
            myCommand.Parameters.Add("@nazwa", SqlDbType.VarChar).Value = tabela.Trim()
            myCommand.Parameters("@nazwa").Direction = ParameterDirection.Input
            myCommand.Parameters.Add("@liczba", SqlDbType.Int).Value = ile
            myCommand.Parameters("@liczba").Direction = ParameterDirection.Input
            myCommand.Parameters.Add("@wynik", SqlDbType.Int)
            myCommand.Parameters("@wynik").Direction = ParameterDirection.Output
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.CommandText = "spIdentyfikator"

            If Not (trans Is Nothing) Then myCommand.Transaction = trans

            ' Nothing is read from the result set. The value comes only from the output parameter,
            ' which is set once the call completes.
            myCommand.ExecuteScalar()

            tbl_insIdent_max_id = CInt(myCommand.Parameters("@wynik").Value)
        Catch ex As Exception
            blad("~Błąd uzyskania ID dla tabeli: " & tabela, ex, Nothing, Nothing)
            tbl_insIdent_max_id = -1
        End Try
        myCommand.Dispose()
    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can go inside a SQL literal that the caller quotes
    ''' itself, e.g. it's becomes it''s.
    ''' </summary>
    Public Shared Function str2sql(ByVal str As String) As String
        str2sql = str.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Doubles single quotes and adds the enclosing quotes, with an N prefix for a Unicode literal
    ''' unless BezNChar is True. For example, "it's" becomes N'it''s'. Every lookup in
    ''' PodajGTSlownik uses this form.
    ''' </summary>
    Public Shared Function str2sqlQuot(ByVal str As String, Optional ByRef BezNChar As Boolean = False) As String
        str2sqlQuot = If(BezNChar, "", "N") & "'" & str.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Formats a date for display, file exchange or SQL text according to sposob. The result is ""
    ''' for anything that is Nothing, DBNull, not a DateTime, or not later than the start of 1900,
    ''' and also for a sposob with no Case.
    ''' </summary>
    Public Shared Function dt2str(ByVal dt As Object, Optional ByVal sposob As Daty2StrEnum = Daty2StrEnum.Dt2StrPolska) As String
        dt2str = ""
        If Not IsDBNull(dt) AndAlso Not (IsNothing(dt)) AndAlso (dt.GetType().ToString = "System.DateTime" Or dt.GetType().ToString = "System.Date") AndAlso dt > New DateTime(1900, 1, 1) Then
            Dim dt1 As DateTime = CDate(dt)

            ' The SQL forms come ready to paste into a query. Dt2StrSQL and Dt2StrSQLCzas put
            ' single quotes around year/month/day (plus hour:minute:second for the latter), and
            ' the Cast forms wrap a yyyy/MM/dd pattern in CAST(... as DateTime). Dt2StrEPP appends
            ' six zeros for the time, and the other forms return plain text.
            Select Case sposob
                Case Daty2StrEnum.Dt2StrPolska
                    dt2str = dt1.ToString("yyyy/MM/dd")
                Case Daty2StrEnum.Dt2StrSQLAmerykanski
                    dt2str = dt1.ToString("MM/dd/yyyy")
                Case Daty2StrEnum.Dt2StrEPP
                    dt2str = dt1.ToString("yyyyMMdd") & "000000"
                Case Daty2StrEnum.Dt2StrSQL
                    dt2str = "'" & dt1.Year.ToString("0000") & "/" & dt1.Month.ToString("00") & "/" & dt1.Day.ToString("00") & "'"
                Case Daty2StrEnum.Dt2StrNimiecki
                    dt2str = dt1.ToString("dd.MM.yy")
                Case Daty2StrEnum.Dt2StrSQLCzas
                    dt2str = "'" & dt1.Year.ToString("0000") & "/" & dt1.Month.ToString("00") & "/" & dt1.Day.ToString("00") & " " & dt1.Hour.ToString("00") & ":" & dt1.Minute.ToString("00") & ":" & dt1.Second.ToString("00") & "'"
                Case Daty2StrEnum.yyMMdd_kropka
                    dt2str = dt1.ToString("yy.MM.dd")
                Case Daty2StrEnum.DT2StrPolskaCzas
                    dt2str = dt1.ToString("yyyy/MM/dd HH:mm:ss")
                Case Daty2StrEnum.Dt2StrSQLCast
                    dt2str = "CAST ('" & dt1.ToString("yyyy/MM/dd") & "' as DateTime)"
                Case Daty2StrEnum.Dt2StrSQLCzasCast
                    dt2str = "CAST ('" & dt1.ToString("yyyy/MM/dd HH:mm:ss") & "' as DateTime)"
                Case Daty2StrEnum.Dt2StrPolskaCiagiem
                    dt2str = dt1.ToString("yyyyMMdd")
            End Select
        End If
    End Function

    ''' <summary>
    ''' Creates a parameter with the given name and value, then sets SqlDbType explicitly, so the
    ''' type no longer depends on what the value would infer.
    ''' </summary>
    Friend Shared Function NewSqlParameters(ByVal SqlParamName As String, ByVal SqlParamType As SqlDbType, ByVal SqlValue As Object) As SqlParameter
        Dim SqlParam As New SqlParameter(SqlParamName, SqlValue)
        SqlParam.SqlDbType = SqlParamType
        Return SqlParam
    End Function

    ''' <summary>
    ''' Fills ParamDst with new parameters carrying the name, type and value of each source
    ''' parameter, so the same set can be attached to another command. Direction and size are not
    ''' copied. The function always returns True, and an empty source gives an empty array.
    ''' </summary>
    Friend Shared Function CopySqlParameters(ByRef ParamSrc() As SqlParameter, ByRef ParamDst() As SqlParameter) As Boolean
        CopySqlParameters = True
        Dim licz As Integer = 0
        ParamDst = New SqlParameter() {}
        For Each element As SqlParameter In ParamSrc
            ' ReDim Preserve grows the array by one slot per element and keeps those already
            ' copied.
            ReDim Preserve ParamDst(licz)
            ParamDst(licz) = NewSqlParameters(element.ParameterName, element.SqlDbType, element.Value)
            licz += 1
        Next
    End Function

    ''' <summary>
    ''' Checks one or more comma-separated Polish NIP tax numbers with the standard weighted
    ''' checksum. One bad entry makes the whole result False. An input of at most one character
    ''' after trimming returns True.
    ''' </summary>
    Public Shared Function SprawdzNipyPoprawne(ByVal NIPstr As String) As Boolean
        Dim NIP As String
        SprawdzNipyPoprawne = True
        Dim wagi() As Byte = {6, 5, 7, 2, 3, 4, 5, 6, 7}
        If NIPstr.Trim.Length > 1 Then
            Dim tIdPodm As Int64
            Dim tabele() As String = NIPstr.Split(","c)


            For Each NIP In tabele
                ' Spaces and dashes are removed first, so "123-456-78-90" is checked as
                ' 1234567890. An empty entry, such as one left by a trailing comma, fails the
                ' length test.
                NIP = NIP.Trim.Replace(" ", "").Replace("-", "")
                tIdPodm = 0
                If IsNumeric(NIP) And NIP.Length = 10 Then
                    For a As Byte = 1 To 9
                        ' For 1234567890, the weighted sum of the first nine digits is 230, and
                        ' 230 mod 11 = 10. No final digit can equal 10, so the input returns
                        ' False.
                        tIdPodm += wagi(a - 1) * CInt(Mid(NIP, a, 1))
                    Next
                    If tIdPodm Mod 11 <> CInt(Right(NIP, 1)) Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Next

        End If

    End Function

    ''' <summary>
    ''' Wraps a name in double quotes and doubles any inner double quote, e.g. my"db becomes
    ''' "my""db".
    ''' </summary>
    Public Shared Function NameConnStr(ByVal Name As String) As String
        NameConnStr = Chr(34) & Name.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34)
    End Function

    ''' <summary>
    ''' Returns True when any comma-separated NIP in NIPstr, ignoring dashes and spaces, equals the
    ''' NIP stored in the database. With LicencjaBiuroRachunkowe it reads pd_LicNIP of the first
    ''' pd__Podmiot row; otherwise it reads adr_NIP of the first address with adr_typAdresu=8.
    ''' </summary>
    Public Shared Function SprawdzNip(ByVal mySQLConn As SqlConnection, ByVal NIPstr As String, Optional ByVal LicencjaBiuroRachunkowe As Boolean = False) As Boolean
        SprawdzNip = False
        Dim tabele() As String
        Dim Dt As New DataTable
        If NIPstr.Trim.Length > 1 Then
            tabele = NIPstr.Split(","c)
            Dim sqly As String = If(LicencjaBiuroRachunkowe, "SELECT TOP 1 ISNULL (pd_LicNIP,'') as adr_NIP FROM dbo.pd__Podmiot ORDER BY p_Id", "SELECT TOP 1 adr_NIP FROM dbo.adr__Ewid WHERE adr_typAdresu=8 ORDER BY adr_Id")
            If sql_Select(mySQLConn, True, Dt, sqly, "Błąd odczytu danych NIPu") Then
                ' The result is False when the input is one character or shorter, the query fails,
                ' or no row is found.
                If Dt.Rows.Count = 1 Then
                    For Each NIP As String In tabele
                        If StrComp(NIP.Trim.Replace("-", "").Replace(" ", ""), Dt.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", "")) = 0 Then
                            SprawdzNip = True
                        End If
                    Next
                End If

            End If
        End If
        Dt.Dispose()
        Return SprawdzNip
    End Function

    ''' <summary>
    ''' Reverses PassCode. The length of the original text is the difference between the codes of
    ''' the first two characters. After them, each original character is stored as a pair, and
    ''' (first − 32) + (second − 32) gives its code back.
    ''' </summary>
    Public Shared Function PassDeCode(ByVal ps As String) As String
        Dim los As New System.Random
        Dim psWynik As String = ""
        Dim Licz As Short
        Dim litera As Byte
        Dim dlugosc As Byte
        Dim eBit As Byte
        Dim seBit As Byte
        Dim zamiana As Byte
        Try
            If ps.Length < 3 Then Return ("")
            dlugosc = Asc(ps.Substring(1, 1)) - Asc(ps.Substring(0, 1))
            Licz = 2
            ' The text must hold at least that many pairs, and pairs beyond the length are
            ' ignored. The result is "" for input that is too short, input under three characters,
            ' or any exception.
            If ps.Length >= (dlugosc * 2) + 2 Then
                Do Until psWynik.Length >= dlugosc
                    litera = Asc(ps.Substring(Licz, 1))
                    eBit = Asc(ps.Substring(Licz + 1, 1)) - 32
                    zamiana = (litera - 32) + eBit
                    psWynik += Chr(zamiana)
                    Licz += 2
                Loop
            Else
                Return ("")
            End If
        Catch ex As Exception
            psWynik = ""
        End Try
        Return (psWynik)
    End Function

    ''' <summary>
    ''' Encodes a text of up to 250 characters into a string about twice as long. The output differs
    ''' on each call because of random choices, and PassDeCode restores the original.
    ''' </summary>
    Public Shared Function PassCode(ByVal ps As String) As String
        Dim los As New System.Random
        Dim indeks As Short
        Dim eBit As Byte
        Dim seBit As Byte
        Dim zamiana As Byte
        Dim psWynik As String
        Dim bufor As String
        Dim rnd As Short

        If ps.Length > 250 Then
            bufor = ps.Substring(0, 250)
        Else
            bufor = ps
        End If

        ' The header is a random code from 65 to 69 followed by that code plus the length, so the
        ' length survives the padding. For "abc" with 66, the header codes are 66 and 69.
        rnd = los.Next(65, 70)
        psWynik = Chr(rnd) & Chr(rnd + bufor.Length)

        ' Texts shorter than 20 characters are padded with random uppercase letters (codes 65–89),
        ' so at least 20 pairs follow the header.
        Do Until bufor.Length >= 20
            bufor += Chr(los.Next(65, 90))
        Loop

        ' Each character c becomes two characters, 32+c−z and 32+z, where z is chosen at random
        ' from a range that depends on c. For "A" (65) with z = 40, the pair is codes 57 and 72,
        ' and PassDeCode computes (57−32)+(72−32) = 65.
        For i As Int16 = 0 To (bufor.Length - 1)
            seBit = Asc(bufor.Substring(i, 1))
            If seBit < 32 Then zamiana = 0
            If seBit >= 32 And seBit < 65 Then zamiana = los.Next(0, 30)
            If seBit >= 65 And seBit < 90 Then zamiana = los.Next(33, 57)
            If seBit >= 90 Then zamiana = los.Next(65, 90)
            eBit = (32 + seBit) - zamiana
            seBit = 32 + zamiana

            psWynik += Chr(eBit)
            psWynik += Chr(seBit)
        Next

        Return (psWynik)
    End Function

    ''' <summary>
    ''' Writes each character code in hexadecimal and joins the codes without separators, e.g. "AB"
    ''' gives "4142".
    ''' </summary>
    Public Shared Function Str2Hex(ByVal str As String) As String
        Dim h As String = ""
        For i As Integer = 0 To (str.Length - 1)
            h += Hex(Asc(str.Substring(i, 1)))
        Next
        Return (h)
    End Function

    ''' <summary>
    ''' Turns a string of hexadecimal digit pairs back into characters, e.g. "4142" gives "AB". Any
    ''' character other than 0–9 or A–F, in either case, makes the result "".
    ''' </summary>
    Public Shared Function Hex2Str(ByVal str As String) As String
        Dim wynik As Integer = 0
        Dim s As String = ""
        wynik = 0
        For Each ch As Char In str.ToUpper
            If Not (Asc(ch) >= 48 And Asc(ch) <= 57 Or Asc(ch) >= 65 And Asc(ch) <= 70) Then
                wynik = -1
                Exit For
            End If
        Next

        ' wynik first marks whether validation passed (0) and is then reused as the read position,
        ' which advances two digits at a time.
        If wynik = 0 Then
            Try
                While wynik < (str.Length - 1)
                    Dim b As Byte = Byte.Parse(str.Substring(wynik, 2), System.Globalization.NumberStyles.HexNumber)
                    s += Chr(b)
                    wynik += 2
                End While
            Catch ex As Exception
                s = ""
            End Try
        Else
            s = ""
        End If
        Return (s)
    End Function

End Class
