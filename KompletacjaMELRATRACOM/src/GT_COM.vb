''' <summary>
''' Builds the database context for one run from the host's open ADODB connection. GTConnection
''' looks up the current user in pd_Uzytkownik and parses server, database and credentials out of
''' the ADODB connection string with InitStringValue. It then opens a separate SqlClient connection
''' and reads the database version. The returned StructBazaSQL carries user, warehouse and
''' connection data, and its InitOK field records whether setup finished. DllFileName reads a
''' registered file path from the current user's registry.
''' </summary>
Public Class GT_COM
    ''' <summary>
    ''' A value type, so each assignment copies it; SqlConn is a reference field, so copies share
    ''' the same open connection.
    ''' </summary>
    Public Structure StructBazaSQL
        Public SqlBaza As String
        Public SqlLogin As String
        Public SqlHaslo As String
        Public ConnectionString As String
        Public SqlSrv As String
        Public WinAuth As Boolean
        Public SqlConn As Data.SqlClient.SqlConnection

        Public GTUserId As Integer
        Public GTUserNazwiskoImie As String
        Public GTUserHaslo As String
        Public GTMagazynId As Integer
        Public GTZestawienieDane As ZestManLib.IZestawienieComDane
        Public GTWersja As Integer
        Public InitOK As Boolean
    End Structure

    Public Shared Function Czy_Jest_Szef(ByVal stc As StructBazaSQL) As Boolean
        ' True only for the user whose uz_id is 1.
        Czy_Jest_Szef = CBool(IIf(stc.GTUserId = 1, True, False))
    End Function

    Public Shared Function GTConnection(ByVal pzest As ZestManLib.IZestawienieComDane) As StructBazaSQL
        Dim con As ADODB.Connection
        Dim rsw As New ADODB.Recordset
        Dim tempstr As String

        Dim cnSQL As Data.SqlClient.SqlConnection

        Dim GTStruct As StructBazaSQL
        ' Reused twice: first for the single statement run on the new connection, later for the
        ' dot-separated parts of the database version.
        Dim sqlSQLarray(0) As String
        sqlSQLarray(0) = "SET LANGUAGE ENGLISH"

        Try
            GTStruct.GTZestawienieDane = pzest
            GTStruct.InitOK = False
            con = pzest.Connection
            ' Every early return leaves InitOK False, which callers check instead of catching
            ' exceptions.
            If con.State <> ADODB.ObjectStateEnum.adStateOpen Then blad("Nie otwarte połączenie z bazą danych", Nothing, Nothing, Nothing) : Return GTStruct

            tempstr = con.ConnectionString
            ' Single quotes are doubled so the identifier is matched as one string literal.
            rsw.Open("SELECT uz_id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik WHERE uz_Identyfikator='" & Replace(pzest.PersonelIdentyfikator, "'", "''") & "'", con)

            If rsw.RecordCount = 0 Then rsw.Close() : blad("Brak podanego użytkownika w bazie danych", Nothing, Nothing, Nothing) : Return GTStruct
            With GTStruct
                .GTUserHaslo = CStr(rsw.Fields("uz_Haslo").Value)
                .GTUserId = CInt(rsw.Fields("uz_id").Value)
                .GTUserNazwiskoImie = rsw.Fields("uz_Nazwisko").Value + " " + rsw.Fields("uz_imie").Value
                rsw.Close()
                .SqlBaza = InitStringValue(tempstr, "Initial Catalog=")
                .SqlSrv = InitStringValue(tempstr, "Source=")
                .SqlLogin = ""
                .SqlHaslo = ""
                ' Credentials are read only for SQL logins; with a trusted connection both stay
                ' empty and SSPI is used below.
                If tempstr.IndexOf("Trusted_Connection=Yes", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    'Windows NT Account
                    .WinAuth = True
                Else
                    'SQL Account
                    .WinAuth = False
                    .SqlHaslo = InitStringValue(tempstr, "Password=")
                    .SqlLogin = InitStringValue(tempstr, "User ID=")
                End If

                ' The warehouse id is kept only when the host is the gt program; otherwise it is
                ' 0.
                If pzest.Program = ZestManLib.ComProgramINT.gt Then
                    .GTMagazynId = CInt(pzest.MagazynId)
                Else
                    .GTMagazynId = 0
                End If
            End With

            ' przygotowanie połączenia z bazą
            cnSQL = New Data.SqlClient.SqlConnection("server=" & GTStruct.SqlSrv & ";" & _
                                      CStr(IIf(GTStruct.WinAuth, _
                                      "Integrated Security=SSPI", _
                                      "uid=" & GTStruct.SqlLogin & ";pwd=" & GTStruct.SqlHaslo)) & _
                                      ";Connection Timeout=0;database=" & GTStruct.SqlBaza)
            ' The string built above sets Connection Timeout=0, so Open waits without a time
            ' limit.
            If cnSQL.State <> Data.ConnectionState.Open Then cnSQL.Open()

            ' On failure the new connection is closed and never stored in the structure, so
            ' SqlConn stays empty.
            If Not sql_Exec(cnSQL, True, sqlSQLarray, "Błąd inicjalizacji połączenia SQL", Nothing, Nothing, 1500) Then cnSQL.Close() : Return GTStruct
            GTStruct.SqlConn = cnSQL
            GTStruct.InitOK = True
        Catch ex As Exception
            ' Exit Function returns the function's default value, a structure with InitOK False
            ' and every field empty, not the partly filled GTStruct.
            blad("Błąd połączenia z bazą danych", ex, Nothing, Nothing)
            ZamknijSQL(cnSQL)
            Exit Function
        End Try
        'ustalnie wersji bazy
        sqlSQLarray = pzest.WersjaBazyDanych.Split("."c)
        ' -1 marks an unknown version. Only a version with at least three parts and a numeric
        ' second part sets it: 1.47.0 gives 47, while 1.47 stays -1.
        GTStruct.GTWersja = -1
        If sqlSQLarray.Length > 2 Then
            If IsNumeric(sqlSQLarray(1)) Then
                Try
                    GTStruct.GTWersja = Val(sqlSQLarray(1))
                Catch ex As Exception
                End Try
            End If
        End If

        Return GTStruct
    End Function

    ''' <summary>
    ''' Returns the trimmed text after OptStr up to the next semicolon, or an empty string when
    ''' OptStr is absent. The match ignores case and can fall inside a longer key: Source= in "Data
    ''' Source=SRV;Initial Catalog=DB" yields SRV.
    ''' </summary>
    Public Shared Function InitStringValue(ByVal ConStr As String, ByVal OptStr As String) As String
        Dim Wynik As String = ""
        Dim i As Integer
        i = ConStr.IndexOf(OptStr, StringComparison.OrdinalIgnoreCase)
        If i >= 0 And ConStr.Length >= (i + OptStr.Length) Then
            Dim TempStr As String = ConStr.Substring(i + OptStr.Length)
            i = TempStr.IndexOf(";")
            If i >= 0 Then
                Wynik = Left(TempStr, i)
            Else
                Wynik = TempStr
            End If
        End If
        Return Wynik.Trim
    End Function

    Public Shared Function DllFileName(ByVal regklucz As String) As String
        Dim ws As String = ""

        Try
            Dim rk As Microsoft.Win32.RegistryKey
            ' OpenSubKey returns Nothing when the key is absent, so the next line throws and the
            ' Catch yields an empty path.
            rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\InsERT Sp. z o.o.\\WlasneCOM\\" & regklucz, False)
            ws = rk.GetValue("Plik", "__!__")
            rk.Close()
            ' The sentinel default marks a missing Plik value, which is then reported as an empty
            ' string, the same as a failed lookup.
            If ws.Trim = "__!__" Then ws = ""
        Catch ex As Exception
            ws = ""
        End Try
        DllFileName = ws
    End Function
End Class
