' Shared helpers that parse date strings (guessing the field order when asked), open SQL Server
' connections and switch their session to English, reduce mail addresses to the bare address, send
' SMTP mail with optional inline images, register a session row bound to the connection's server
' process id, check form fields, fill a combo box and print text within a width. Failures in the
' database, mail and printing helpers are turned into return values (False, MinValue or an error
' text) rather than thrown, and several report them through blad. Both UstawSQL overloads open a
' connection first and then run the same language statement through sql_Exec, closing the
' connection and clearing pools when that statement fails. SendEmail relies on the array form of
' EmailAddresOnlyWhitoutDescription to clean its recipient lists before adding them to the
' message.
Partial Public Class Wspolne_RALSAZA

#Region "Metody RALSAZA"
    ''' <summary>
    ''' Przekonwertuj string na Date
    ''' </summary>
    ''' <param name="StrDate">Oryginalna data jako String</param>
    ''' <param name="RodzajDaty">Rodzaj daty str2date.yyyymmdd lub str2date.yymmdd</param>
    ''' <returns>Data jako Date</returns>
    Public Shared Function Str2Date(ByVal StrDate As String, Optional ByVal RodzajDaty As Str2DateEnum = Str2DateEnum.yyyymmdd) As DateTime
        ' Every path that does not build a date returns this value: input that does not split into
        ' exactly three parts, a kind that matches no Case below, and a DateTime constructor that
        ' rejects the numbers.
        Str2Date = DateTime.MinValue

        Dim Rozbite() As String
        Dim Rozbite_rodzaj As Str2DateEnum

        ' Only the first 10 characters are used, so a trailing time part is cut off, and the
        ' separators '.', '-' and '/' are treated alike; for example, parts 5, 20 and 99 come from
        ' any of these separators.
        Rozbite = (Left(StrDate.Trim, 10).Replace(".", "/").Replace("-", "/")).Split("/")

        If Rozbite.Length = 3 Then
            Dim Liczba1, Liczba2, Liczba3 As Integer
            Try
                ' Val reads the leading numeric text and gives 0 for text with no digits, so a
                ' part such as "ab" becomes 0 rather than failing; the Catch covers a Double too
                ' large to convert to Integer.
                Liczba1 = Val(Rozbite(0))
                Liczba2 = Val(Rozbite(1))
                Liczba3 = Val(Rozbite(2))
            Catch ex As Exception
                Return DateTime.MinValue
            End Try

            ' A kind whose value is 0 makes the field order be guessed from the value ranges; any
            ' other kind is used as given. Branches are tried top to bottom and the first that
            ' fits wins, so a four-digit year in front beats one at the end, and unambiguous
            ' two-digit forms are checked before the ambiguous ones.
            If RodzajDaty = 0 Then
                If Liczba1 >= 1900 And Liczba1 <= 2199 And Liczba2 > 0 And Liczba2 <= 12 And Liczba3 > 0 And Liczba3 <= 31 Then '(y m d)
                    Rozbite_rodzaj = Str2DateEnum.yyyymmdd
                ElseIf Liczba3 >= 1900 And Liczba3 <= 2199 And Liczba2 > 0 And Liczba2 <= 12 And Liczba1 > 0 And Liczba1 <= 31 Then '(d m y)
                    Rozbite_rodzaj = Str2DateEnum.ddmmyyyy
                ElseIf Liczba1 > 31 And Liczba1 < 99 And Liczba2 > 0 And Liczba2 <= 12 And Liczba3 > 0 And Liczba3 <= 31 Then '(y m d)
                    Rozbite_rodzaj = Str2DateEnum.yymmdd
                ElseIf Liczba3 >= 31 And Liczba3 <= 99 And Liczba2 > 0 And Liczba2 <= 12 And Liczba1 > 0 And Liczba1 <= 31 Then '(d m y)
                    Rozbite_rodzaj = Str2DateEnum.ddmmyy
                ElseIf Liczba3 >= 0 And Liczba3 <= 99 And Liczba2 > 0 And Liczba2 <= 12 And Liczba1 > 12 And Liczba1 <= 31 Then '(d m y)
                    Rozbite_rodzaj = Str2DateEnum.ddmmyy
                ElseIf Liczba1 >= 0 And Liczba1 <= 99 And Liczba2 > 0 And Liczba2 <= 12 And Liczba3 > 12 And Liczba3 <= 31 Then '(y m d)- nie da się rozpoznać czy mm-dd-rr czy rr-mm-dd - powinien wchodzić wyżej    yy-mm-dd
                    Rozbite_rodzaj = Str2DateEnum.yymmdd
                ElseIf Liczba1 > 0 And Liczba1 <= 12 And Liczba2 > 12 And Liczba2 <= 31 And Liczba3 >= 0 And Liczba3 <= 99 Then
                    Rozbite_rodzaj = Str2DateEnum.mmddyy
                ElseIf Liczba1 > 0 And Liczba1 <= 12 And Liczba2 > 12 And Liczba2 <= 31 And Liczba3 >= 1900 And Liczba3 <= 2199 Then
                    Rozbite_rodzaj = Str2DateEnum.mmddyyyy
                Else
                    Rozbite_rodzaj = Str2DateEnum.yymmdd
                End If
            Else
                Rozbite_rodzaj = RodzajDaty
            End If

            Try
                Select Case Rozbite_rodzaj
                    Case Str2DateEnum.yyyymmdd
                        Return New DateTime(Liczba1, Liczba2, Liczba3)
                    Case Str2DateEnum.yymmdd
                        ' Two-digit years above 30 go to the 1900s and the rest to the 2000s, so
                        ' 31 gives 1931 and 30 gives 2030.
                        Liczba1 += If(Liczba1 > 30, 1900, 2000)
                        Return New DateTime(Liczba1, Liczba2, Liczba3)
                    Case Str2DateEnum.ddmmyy
                        ' Same pivot as above, applied to the last part; 99 gives 1999 and 7 gives
                        ' 2007.
                        Liczba3 += If(Liczba3 > 30 And Liczba3 <= 99, 1900, 2000)
                        Return New DateTime(Liczba3, Liczba2, Liczba1)
                    Case Str2DateEnum.ddmmyyyy
                        Return New DateTime(Liczba3, Liczba2, Liczba1)
                    Case Str2DateEnum.mmddyy
                        Liczba3 += If(Liczba3 > 30 And Liczba3 <= 99, 1900, 2000)
                        Return New DateTime(Liczba3, Liczba1, Liczba2)
                    Case Str2DateEnum.mmddyyyy
                        Return New DateTime(Liczba3, Liczba1, Liczba2)
                End Select
            Catch ex As Exception
                Return DateTime.MinValue
            End Try
        End If
    End Function
#End Region

    ''' <summary>
    ''' Metoda ustawiająca włąściwości bazy danych podłączenei się do niej
    ''' </summary>
    ''' <param name="MyConn">Połaćzanie przekazane przez referencje</param>
    ''' <returns>True jeżeli się powiodło</returns>
    Public Shared Function UstawSQL(ByRef MyConn As SqlClient.SqlConnection) As Boolean
        ' The result starts as True and is cleared by either failure below, so True means the open
        ' did not fail and the language statement succeeded.
        UstawSQL = True

        If MyConn.State <> ConnectionState.Open Then
            Try
                MyConn.Open()
            Catch ex As Exception
                ' A failed open is reported but does not stop the method; the language statement
                ' below is still attempted and its failure path closes the connection.
                blad("~Błąd otwarcia połączenia z bazą danych SQL", Nothing, Nothing, Nothing)
                UstawSQL = False
            End Try
        End If

        ' SET LANGUAGE ENGLISH sets the session's date format and month names to the English
        ' defaults, so date literals are read the same way whatever the login's default language
        ' is. The current result is passed through as the second argument.
        If Not sql_Exec(MyConn, UstawSQL, "SET LANGUAGE ENGLISH", "Błąd otwarcia połączenia z bazą danych SQL", Nothing, Nothing, 15) Then
            Try
                MyConn.Close()
                ' ClearAllPools empties every SqlClient connection pool in the process, so a
                ' broken pooled connection is not handed out again on the next open.
                SqlClient.SqlConnection.ClearAllPools()
            Catch ex As Exception
            End Try
            UstawSQL = False
        End If
    End Function
    ''' <summary>
    ''' Metoda tworząca nowe połączenie wybraną bazą danych podłączenei się do niej
    ''' </summary>
    ''' <param name="MyConn">Połaćzanie przekazane przez referencje</param>
    ''' <returns>True jeżeli się powiodło</returns>
    Public Shared Function UstawSQL(ByRef MyConn As StructBazaSQL_NonCOM, Optional ByVal RegProject As String = "", Optional ByRef OknoForm As System.Windows.Forms.Form = Nothing) As Boolean
        UstawSQL = True
        ' Any previous connection is closed and disposed before it is replaced; errors from either
        ' step are ignored so a broken old connection never blocks the new one.
        If MyConn.SqlConn IsNot Nothing Then
            Try
                If MyConn.SqlConn.State <> ConnectionState.Closed Then
                    MyConn.SqlConn.Close()
                End If
            Catch ex As Exception
            End Try
            Try
                MyConn.SqlConn.Dispose()
            Catch ex As Exception
            End Try
        End If
        If OknoForm IsNot Nothing Then
            ' The window title shows the given project text and the entity name from MyConn; with
            ' RegProject left empty it begins with " - ".
            OknoForm.Text = RegProject & " - " & MyConn.GTNazwaPodmiotu
        End If
        ' WinAuth chooses Windows integrated security over SQL login and password. Connection
        ' Timeout=0 makes the open wait without a time limit instead of the default number of
        ' seconds.
        MyConn.SqlConn = New SqlClient.SqlConnection("server=" & MyConn.SqlSrv & ";" & If(MyConn.WinAuth, "Integrated Security=SSPI", "uid=" & MyConn.SqlLogin & ";pwd=" & MyConn.SqlHaslo) & _
                                                     ";Connection Timeout=0" & _
                                                     ";database=" & MyConn.SqlBaza)
        If MyConn.SqlConn.State <> ConnectionState.Open Then
            Try
                MyConn.SqlConn.Open()
            Catch ex As Exception
                ' As in the other overload, the open failure is only reported; the following
                ' language statement decides whether the connection is closed and pools are
                ' cleared.
                blad("~Błąd otwarcia połączenia z wybraną bazą danych: " & MyConn.SqlBaza, Nothing, Nothing, Nothing)
                UstawSQL = False
            End Try
        End If
        ' The session language is set on the new connection; on failure it is closed and pools are
        ' cleared, and False is returned with the SqlConn member still holding that closed
        ' connection.
        If Not sql_Exec(MyConn.SqlConn, UstawSQL, "SET LANGUAGE ENGLISH", "~Błąd otwarcia połączenia z wybraną bazą danych: " & MyConn.SqlBaza, Nothing, Nothing, 15) Then
            Try
                MyConn.SqlConn.Close()
                SqlClient.SqlConnection.ClearAllPools()
            Catch ex As Exception
            End Try
            UstawSQL = False
        End If
    End Function

    ''' <summary>
    ''' Odfiltrowanie adresu Email bez opisu (z usunięciem mailto:)
    ''' </summary>
    ''' <param name="EmailAddress">Adres odbiorcy Email</param>
    ''' <returns>Odfiltrowany adres Email</returns>
    Public Shared Function EmailAddresOnlyWhitoutDescription(ByVal EmailAddress As String) As String
        Dim Adres1 As String
        Dim Adres2 As String
        Dim Adres As String = ""
        Dim ZnakAdres1 As Integer
        Dim ZnakAdres2 As Integer
        Dim ret As Boolean = False

        ' Any "mailto:" prefix is removed first, so a link-style value is treated like a plain
        ' address.
        EmailAddress = EmailAddress.Replace("mailto:", "")

        If EmailAddress.Contains("<") Or EmailAddress.Contains(">") Then
            ZnakAdres1 = EmailAddress.IndexOf("<")
            ZnakAdres2 = EmailAddress.IndexOf(">")
            ' Only the first '<' and first '>' are used, and they must appear in that order; a
            ' lone bracket or '>' before '<' leaves the result empty.
            If ZnakAdres1 >= 0 AndAlso ZnakAdres1 < ZnakAdres2 Then
                ' Adres2 is the text inside the brackets and Adres1 is everything outside them;
                ' spaces are stripped from both.
                Adres2 = EmailAddress.Substring(ZnakAdres1 + 1, ZnakAdres2 - ZnakAdres1 - 1).Replace(" ", "")
                Adres1 = EmailAddress.Remove(ZnakAdres1, ZnakAdres2 - ZnakAdres1 + 1).Replace(" ", "")
                ' Exactly one of the two parts may contain '@'; that part is returned. When both
                ' or neither contain it, the result stays empty.
                If Adres1.Contains("@") AndAlso Not Adres2.Contains("@") Then
                    Adres = Adres1
                    ret = True
                End If
                If Not ret AndAlso Not Adres1.Contains("@") AndAlso Adres2.Contains("@") Then
                    Adres = Adres2
                End If
            End If
        ElseIf EmailAddress.Contains("@") Then
            Adres = EmailAddress
        End If
        EmailAddresOnlyWhitoutDescription = Adres
    End Function

    ''' <summary>
    ''' Odfiltrowanie adresów Emial bez opisu (z usunięciem mailto:)
    ''' </summary>
    ''' <param name="EmailAddress">Adresy odbiorców Emial</param>
    ''' <returns>Odfiltrowane adresy Email</returns>
    Public Shared Function EmailAddresOnlyWhitoutDescription(ByVal EmailAddress() As String) As String()
        For i As Integer = 0 To EmailAddress.Length - 1
            EmailAddress(i) = EmailAddresOnlyWhitoutDescription(EmailAddress(i))
        Next
        Return EmailAddress
    End Function

    ''' <summary>
    ''' Sends one message through the given SMTP server and returns an empty string on success or an
    ''' error text starting with "Błąd" or "Błedny"; exceptions are caught here, not thrown to the
    ''' caller.
    ''' </summary>
    Public Shared Function SendEmail( _
                                       ByVal Email_From As String, _
                                       ByVal Email_To As String, _
                                       ByVal Email_Login As String, _
                                       ByVal Email_Pass As String, _
                                       ByVal Email_SMTP As String, _
                                       ByVal Email_Subject As String, _
                                       ByVal Email_Body As String, _
                                       Optional ByVal Port As Integer = 587, _
                                       Optional ByVal Attachments As List(Of String) = Nothing, _
                                       Optional ByVal HTML As Boolean = False, _
                                       Optional ByVal SSL As Boolean = False, _
                                       Optional ByVal Email_CC As String = "", _
                                       Optional ByVal Email_BCC As String = "", _
                                       Optional ByVal Email_ReadConfirmation As String = "", _
                                       Optional ByVal Email_EmbeddedImagesHTML As Boolean = False, _
                                       Optional ByVal Email_HighPriority As Boolean = False, _
                                       Optional ByVal Email_Xmailer As String = "" _
                                       ) As String


        Dim sendbox As String = ""
        Dim MyEmail As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage()
        Dim Email_ToTempArray() As String
        Dim Email_CCTempArray() As String
        Dim Email_BCCTempArray() As String

        Dim AdresTemp As String
        Dim LinkedResourceList As New List(Of System.Net.Mail.LinkedResource)
        Dim HTMLLinkedResourceId As Integer = 1
        Dim ImageNKeywordsCode As System.Text.RegularExpressions.MatchCollection
        Dim AdresFrom As String = ""

        Try
            'Filtrowanie adresu Od kogo

            If Email_From.Contains("<") AndAlso Email_From.Contains(">") Then
                Dim Adres1 As String
                Dim Adres2 As String
                Dim ZnakAdres1 As Integer
                Dim ZnakAdres2 As Integer
                Dim ret As Boolean = False

                ZnakAdres1 = Email_From.IndexOf("<")
                ZnakAdres2 = Email_From.IndexOf(">")
                If ZnakAdres1 < ZnakAdres2 Then
                    Adres2 = Email_From.Substring(ZnakAdres1 + 1, ZnakAdres2 - ZnakAdres1 - 1)
                    Adres1 = Email_From.Remove(ZnakAdres1, ZnakAdres2 - ZnakAdres1 + 1)
                    If Adres1.Contains("@") AndAlso Not Adres2.Contains("@") Then
                        Email_From = Adres1.Replace(" ", "")
                        AdresFrom = Adres2.Trim
                        ret = True
                    End If
                    If Not ret AndAlso Not Adres1.Contains("@") AndAlso Adres2.Contains("@") Then
                        Email_From = Adres2.Replace(" ", "")
                        AdresFrom = Adres1.Trim
                        ret = True
                    End If
                End If
                ' A bracketed sender that cannot be split this way aborts before anything is sent;
                ' the Finally block still disposes the message.
                If Not ret Then
                    Return "Błedny adres Email wysyłki od kogo: " & Email_From
                End If
            End If

            Dim sc As New System.Net.Mail.SmtpClient()

            ' Semicolons and commas both separate recipients; spaces are removed before splitting,
            ' so "a; b" yields two entries. Entries that come back empty are skipped below.
            Email_ToTempArray = EmailAddresOnlyWhitoutDescription(Email_To.Replace(";", ",").Replace(" ", "").Split(","))
            If String.IsNullOrEmpty(Email_CC) Then
                Email_CCTempArray = Nothing
            Else
                Email_CCTempArray = EmailAddresOnlyWhitoutDescription(Email_CC.Replace(";", ",").Replace(" ", "").Split(","))
            End If
            If String.IsNullOrEmpty(Email_BCC) Then
                Email_BCCTempArray = Nothing
            Else
                Email_BCCTempArray = EmailAddresOnlyWhitoutDescription(Email_BCC.Replace(";", ",").Replace(" ", "").Split(","))
            End If

            If Attachments IsNot Nothing Then
                For Each File As String In Attachments
                    ' Each Attachment opens its file at once, so one missing or locked file makes
                    ' the whole send fail with an error text.
                    MyEmail.Attachments.Add(New System.Net.Mail.Attachment(File))
                Next
            End If

            If AdresFrom.Length > 0 Then
                MyEmail.From = New System.Net.Mail.MailAddress(Email_From, AdresFrom)
            Else
                MyEmail.From = New System.Net.Mail.MailAddress(Email_From)
            End If
            For Each EmailTo As String In Email_ToTempArray
                ' Only entries containing '@' are added; entries the filter emptied are skipped
                ' rather than passed to MailAddress, which would throw on them.
                If Not String.IsNullOrEmpty(EmailTo) AndAlso EmailTo.Contains("@") Then
                    MyEmail.To.Add(EmailTo.Trim)
                End If
            Next
            If Email_CCTempArray IsNot Nothing Then
                For Each EmailCC As String In Email_CCTempArray
                    If Not String.IsNullOrEmpty(EmailCC) AndAlso EmailCC.Contains("@") Then
                        MyEmail.CC.Add(EmailCC.Trim)
                    End If
                Next
            End If
            If Email_BCCTempArray IsNot Nothing Then
                For Each EmailBCC As String In Email_BCCTempArray
                    If Not String.IsNullOrEmpty(EmailBCC) AndAlso EmailBCC.Contains("@") Then
                        MyEmail.Bcc.Add(EmailBCC.Trim)
                    End If
                Next
            End If
            If Email_HighPriority Then
                MyEmail.Priority = System.Net.Mail.MailPriority.High
            End If
            MyEmail.Subject = Email_Subject

            MyEmail.IsBodyHtml = HTML
            ' Inline images are handled only when the body is HTML and embedding was requested;
            ' otherwise the body is set as is and img sources stay untouched.
            If HTML And Email_EmbeddedImagesHTML Then
                ' Group 1 captures the src value together with its quotes, and both double and
                ' single quotes are trimmed off below. Each image that yields a resource gets its src
                ' replaced by a quoted cid reference.
                ImageNKeywordsCode = System.Text.RegularExpressions.Regex.Matches(Email_Body, "<img[^>]*?src\s*=\s*([""']?[^'"">]+?['""])[^>]*?>", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)

                For Each ImgMatch As System.Text.RegularExpressions.Match In ImageNKeywordsCode
                    Try
                        Dim res As System.Net.Mail.LinkedResource = Nothing
                        If ImgMatch.Groups.Count > 1 Then
                            ' Group 1 still holds the quotes from the body; they are trimmed here
                            ' only to get the location, while the quoted text is used later for
                            ' replacement.
                            AdresTemp = ImgMatch.Groups(1).Value
                            AdresTemp = AdresTemp.Trim(New Char() {ChrW(34), "'"c})
                            ' Sources starting with "http" are downloaded into memory and typed
                            ' from the server's Content-Type header; the resource keeps the
                            ' Content-ID that LinkedResource generates itself.
                            If AdresTemp.Length > 4 AndAlso Left(AdresTemp, 4).ToLower = "http" Then
                                'Obrazek z serwera internetowego
                                Dim wc As New System.Net.WebClient
                                Dim bytes As Byte() = wc.DownloadData(AdresTemp)
                                Dim ms As New System.IO.MemoryStream(bytes)
                                res = New System.Net.Mail.LinkedResource(ms, wc.ResponseHeaders("Content-Type"))
                            ElseIf System.IO.File.Exists(AdresTemp) Then
                                'Obrazek z pliku
                                Dim imageType As String = System.IO.Path.GetExtension(AdresTemp)
                                If imageType.Length > 0 Then
                                    imageType = imageType.Substring(1)
                                    res = New System.Net.Mail.LinkedResource(AdresTemp)
                                    res.ContentId = String.Format("img{0}.{1}", HTMLLinkedResourceId, imageType)
                                    res.TransferEncoding = System.Net.Mime.TransferEncoding.Base64
                                    res.ContentType.MediaType = String.Format("image/{0}", imageType)
                                    res.ContentType.Name = res.ContentId
                                End If
                            End If
                            ' Sources that are neither downloadable nor existing files create no
                            ' resource and stay unchanged in the body.
                            If res IsNot Nothing Then
                                'Dodanie do linkowanych
                                LinkedResourceList.Add(res)
                                AdresTemp = String.Format("'cid:{0}'", res.ContentId)
                                ' Replace rewrites every occurrence of that quoted src text in the
                                ' body at once, so repeated uses of one image all point to the
                                ' same cid.
                                Email_Body = Email_Body.Replace(ImgMatch.Groups(1).Value, AdresTemp)
                                ' The counter advances only when a resource was added, so
                                ' numbering stays continuous across skipped images.
                                HTMLLinkedResourceId += 1
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next

                ' The HTML body with its rewritten cid references goes into an alternate view
                ' holding the linked resources; Body is not set in this branch.
                Dim HTMLView As System.Net.Mail.AlternateView = System.Net.Mail.AlternateView.CreateAlternateViewFromString(Email_Body, Nothing, "text/html")
                For Each res As System.Net.Mail.LinkedResource In LinkedResourceList
                    HTMLView.LinkedResources.Add(res)
                Next
                MyEmail.AlternateViews.Add(HTMLView)

            Else
                MyEmail.Body = Email_Body
            End If

            If Not String.IsNullOrEmpty(Email_ReadConfirmation.Trim) Then
                ' Disposition-Notification-To asks the recipient's mail client for a read receipt
                ' sent to the given address.
                MyEmail.Headers.Add("Disposition-Notification-To", Email_ReadConfirmation.Trim)
            End If
            If Not String.IsNullOrEmpty(Email_Xmailer.Trim) Then
                MyEmail.Headers.Add("X-Mailer", Email_Xmailer.Trim)
            End If

            'serwer smtp
            sc.Host = Email_SMTP
            sc.Port = Port
            ' UseDefaultCredentials is turned off before the explicit login is assigned, so the
            ' given login and password are sent instead of the current Windows account.
            sc.UseDefaultCredentials = False
            sc.Credentials = New System.Net.NetworkCredential(Email_Login, Email_Pass)
            sc.EnableSsl = SSL

            sc.Send(MyEmail)
        Catch ex As Exception
            sendbox = "Błąd wysłania Emaila. Opis błędu: " & ex.Message
        Finally
            ' Disposing the message also releases attachment file handles and the streams of
            ' downloaded images, on every path including early returns and failures.
            MyEmail.Dispose()
        End Try
        Return sendbox
    End Function

    ''' <summary>
    ''' Ustwa parametry sesji w tabeli Sesja GT
    ''' </summary>
    ''' <param name="UserId">Identyfikator uzytkownika, dla którego ustawiamy sesję. Np. id_uzytkownika zapisano w dok_MagHistoria</param>
    ''' <param name="ApplicationId">Identyfikator programu do którego "podłączamy" się. Czyli insertGT</param>
    ''' <param name="SqlConn">Obiekt połączenia SQL. Jak jest jakaś transakcja w wartościach CONNECTION i SPID będzie się zawierac ta transakcja.</param>
    ''' <returns>Informacje czy ustawienie parametrów sesji się powiodło</returns>
    Public Shared Function SetInsertGT_pd_Sesja(ByVal UserId As Integer, ByVal ApplicationId As Wspolne_RALSAZA.pdSesjaApplicationId, ByVal SqlConn As System.Data.SqlClient.SqlConnection) As Boolean
        Dim BlokadySQL As New Data.DataTable
        Dim SqlQuery As String

        ' Declared with upper bound 4, which gives the five slots @P1 to @P5.
        Dim SqlParameters(4) As System.Data.SqlClient.SqlParameter

        If SqlConn.State <> Data.ConnectionState.Open Then
            Try
                SqlConn.Open()
            Catch ex As Exception
                blad("Błąd otwarcia połączenia SQL", ex, Nothing, Nothing)
                Return False
            End Try
        End If

        ' Exactly one pd_Blokada row with bl_id 1 is required; a failed read, no row or more than
        ' one row returns False before the session is touched.
        If Not sql_Select(SqlConn, True, BlokadySQL, _
                          "SELECT bl_BlokadaSubiekt, bl_BlokadaRew " & _
                          "FROM dbo.pd_Blokada " & _
                          "WHERE bl_id=1", _
                          "Błąd odczytu informacji o blokadzie Subiekt/Rewizor", Nothing, 1500, Nothing) _
        OrElse BlokadySQL.Rows.Count <> 1 Then

            Return False
        End If

        SqlQuery = "DECLARE @uid" & vbTab & vbTab & "AS INT" & NewLine()
        SqlQuery &= "DECLARE @hid" & vbTab & vbTab & "AS TNazwa" & NewLine()
        SqlQuery &= "DECLARE @apid" & vbTab & vbTab & "AS INT" & NewLine()
        SqlQuery &= "DECLARE @dataRew " & vbTab & "AS datetime" & NewLine()
        SqlQuery &= "DECLARE @dataSub " & vbTab & "AS datetime" & NewLine()
        SqlQuery &= "SET @uid =" & vbTab & vbTab & "@P1" & NewLine()
        SqlQuery &= "SET @hid =" & vbTab & vbTab & "@P2" & NewLine()
        SqlQuery &= "SET @apid =" & vbTab & vbTab & "@P3" & NewLine()
        SqlQuery &= "SET @dataRew =" & vbTab & "@P4" & NewLine()
        SqlQuery &= "SET @dataSub =" & vbTab & "@P5" & NewLine()

        ' Leftover pd_Sesja and dok_MagDysp rows from an earlier use of the same server process id
        ' are removed first, so a reused connection does not inherit another session's state.
        SqlQuery &= "DELETE FROM dbo.pd_Sesja WHERE ss_spid = @@SPID" & NewLine()
        SqlQuery &= "DELETE FROM dbo.dok_MagDysp WHERE md_spid = @@SPID" & NewLine()

        SqlQuery &= "UPDATE dbo.pd_Sesja SET ss_uid = @uid, ss_hid = @hid, ss_apid = @apid, ss_data = getdate(), ss_ignore = 0 , ss_data_zamkniecia = @dataSub, ss_data_blokady_rach = @dataRew WHERE ss_spid = @@spid" & NewLine()
        ' When the UPDATE matched no row for this @@SPID, the INSERT creates it; either way one
        ' row for the connection holds the new values.
        SqlQuery &= "IF @@ROWCOUNT<=0" & NewLine()
        SqlQuery &= "BEGIN" & NewLine()
        SqlQuery &= vbTab & "INSERT INTO pd_Sesja (ss_spid, ss_uid, ss_hid, ss_apid, ss_data_zamkniecia, ss_data_blokady_rach) VALUES (@@spid, @uid, @hid, @apid, @dataSub, @dataRew)" & NewLine()
        SqlQuery &= "END" & NewLine()


        SqlParameters(0) = New System.Data.SqlClient.SqlParameter("@P1", UserId) '- użytkownik
        SqlParameters(0).SqlDbType = SqlDbType.Int
        ' The machine name identifies the workstation in ss_hid, converted from the TNazwa
        ' variable in the query.
        SqlParameters(1) = New System.Data.SqlClient.SqlParameter("@P2", System.Environment.MachineName) '- host (nazwa maszyny na której pracujemy)
        SqlParameters(1).SqlDbType = SqlDbType.VarChar
        SqlParameters(2) = New System.Data.SqlClient.SqlParameter("@P3", ApplicationId) '- identyfikator aplikacji 
        SqlParameters(2).SqlDbType = SqlDbType.Int
        ' bl_BlokadaRew goes into ss_data_blokady_rach and bl_BlokadaSubiekt into
        ' ss_data_zamkniecia, both copied from the single row read above.
        SqlParameters(3) = New System.Data.SqlClient.SqlParameter("@P4", BlokadySQL.Rows(0).Item("bl_BlokadaRew")) '- data rewizjna bazy danych 
        SqlParameters(3).SqlDbType = SqlDbType.DateTime
        SqlParameters(4) = New System.Data.SqlClient.SqlParameter("@P5", BlokadySQL.Rows(0).Item("bl_BlokadaSubiekt")) '- data zamknięcia bazy danych 
        SqlParameters(4).SqlDbType = SqlDbType.DateTime

        ' The whole batch runs as one command with the five parameters; its success is the
        ' method's result.
        Return sql_Exec(SqlConn, True, SqlQuery, "Błąd ustawienia sesji połączenia z Insert GT", Nothing, SqlParameters, 1500)
    End Function

    ''' <summary>
    ''' sprawdza parametr czy jest wypełiony
    ''' </summary>
    ''' <param name="obj">Parametr</param>
    ''' <param name="tooltp">Tooltip do wyświetlenia</param>
    ''' <param name="blad_opis">Tekst tooltipa</param>
    ''' <returns>True jeżeli poprawne</returns>
    Public Shared Function konfig_check(ByVal obj As TextBox, _
                            ByVal tooltp As ToolTip, _
                            Optional ByVal blad_opis As String = "Parametr musi być wpisany") As Boolean

        konfig_check = True 'załąęcznie poprawne
        ' Whitespace-only text counts as empty. On failure the tooltip is shown for the field and
        ' focus moves to it, so the user sees which field blocked the check.
        If String.IsNullOrEmpty(obj.Text.Trim) Then 'KONTROLA
            TipShowUni(obj, tooltp, blad_opis, True, 1.5D) 'wyświetlenie pola
            obj.Focus() 'ustawienie aktywnym tego pola
            konfig_check = False 'błędne
        End If
        Return konfig_check

    End Function
    Public Shared Function konfig_check(ByVal obj As ComboBox, _
                            ByVal tooltp As ToolTip, _
                            Optional ByVal blad_opis As String = "Parametr musi być wybrany") As Boolean

        konfig_check = True 'załąęcznie poprawne
        ' SelectedIndex -1 means nothing is selected; typed text that matches no item also leaves
        ' it at -1 and fails the check.
        If obj.SelectedIndex = -1 Then 'KONTROLA
            TipShowUni(obj, tooltp, blad_opis, True, 1.5D) 'wyświetlenie pola
            obj.Focus() 'ustawienie aktywnym tego pola
            konfig_check = False 'błędne
        End If
        Return konfig_check

    End Function

    ''' <summary>
    ''' Metoda wypełnia ComboBoxa w innych oknach podanymi polami własnymi z podaniem ewenutlanej domyślnej pozycji
    ''' </summary>
    ''' <param name="CmbBox">ComboBox do wypełnienia</param>
    ''' <param name="ListPoleWlasne">Lista dostępnych pól własnych do wypełnienia</param>
    ''' <param name="DomyslnyId">Opcjonalnie, ID pola domyślnego do zanaczenia</param>
    ''' <returns>ComboBoxData uzywane do wypełnienia Comboboxa, można użyć do dodatkowych parametrów</returns>
    Friend Shared Function WypelnijComboBoxPoleWlasne(ByRef CmbBox As ComboBox, ByVal ListPoleWlasne As List(Of PolaWlasne), Optional ByVal DomyslnyId As Integer = -1999999999) As ComboBoxData
        Dim CB As New ComboBoxData(CmbBox)
        For i As Integer = 0 To ListPoleWlasne.Count - 1
            CB.Add(ListPoleWlasne.Item(i).NazwaPola, ListPoleWlasne.Item(i).IDPola)
        Next
        ' DomyslnyId is passed on unchanged; when the caller gives none, the default constant is
        ' used as the ID to select.
        CB.SetSelectedID(DomyslnyId)
        ' The ComboBoxData wrapper is returned so the caller can read IDs or change the selection
        ' later.
        WypelnijComboBoxPoleWlasne = CB
    End Function

    ''' <summary>
    ''' Metoda drukuje dowolny tekst do wskazanego obszaru tablicy e.Graphics kontekstu drukarki PrintPageEventArgs
    ''' </summary>
    ''' <param name="ev">Tablica graficzna drukarki PrintPageEventArgs</param>
    ''' <param name="StringToPring">Drukowany tekst</param>
    ''' <param name="PBrush">Pędzel</param>
    ''' <param name="FontToPrint">Font</param>
    ''' <param name="PosX">Pozycja X w pikselach</param>
    ''' <param name="PosY">Pozycja Y w pikselach</param>
    ''' <param name="MaxWidth">Maksymalna długość wydrukowania menu, Jesli zosatnie podana, to dla każdego pola zostanie doliczona potrzebna mu długość i jeżeli dla któregos pola albo dla wszystkich przekroczy szerokość - zostanie wydrukowanie pomniejszone mniejszą czcionką</param>
    ''' <param name="ShrinkFont">Czy drukować pomniejszoną czcionką, jeżeli napis przekroczy MaxWIdth</param>
    ''' <param name="CenterString">Czy centrować napis, jeżeli jest podana MaxWIdth</param>
    ''' <returns>False w przypadku błędu</returns>
    Friend Shared Function PrintStringMaxWidth(ByVal ev As System.Drawing.Printing.PrintPageEventArgs, ByVal StringToPring As String, ByVal PBrush As System.Drawing.Brush, ByVal FontToPrint As System.Drawing.Font, ByVal PosX As Integer, ByVal PosY As Integer, ByVal MaxWidth As Integer, ByVal ShrinkFont As Boolean, ByVal CenterString As Boolean)
        'MaxWIdth - maksymalna długość 

        PrintStringMaxWidth = False
        ' Either the caller's font or a smaller copy of it; copies made here are disposed here,
        ' the caller's font never is.
        Dim FontUsed As Font

        Try
            FontUsed = FontToPrint
            If ShrinkFont Then
                ' Each pass tries a font 0.25 units smaller: a 10-unit font measuring 120 pixels
                ' against MaxWidth 100 tries 9.75, 9.5 and so on until the text fits. If the size
                ' reaches zero, the Font constructor throws and the catch returns False.
                While ev.Graphics.MeasureString(StringToPring, FontUsed).Width > MaxWidth
                    Dim FontPoprzedni As Font = FontUsed
                    FontUsed = New System.Drawing.Font(FontToPrint.FontFamily, FontUsed.Size - 0.25, FontToPrint.Style, FontToPrint.Unit, FontToPrint.GdiCharSet)
                    ' Each intermediate font is disposed once it has been replaced, so a long
                    ' shrink loop does not pile up GDI objects.
                    If FontPoprzedni IsNot FontToPrint Then FontPoprzedni.Dispose()
                End While
            End If
            ' With centering, the text is shifted right by half the unused width, (MaxWidth minus
            ' the text width) divided by 2. Text still wider than MaxWidth gets a negative offset
            ' and starts left of PosX.
            ev.Graphics.DrawString(StringToPring, FontUsed, PBrush, PosX + If(CenterString, (MaxWidth - ev.Graphics.MeasureString(StringToPring, FontUsed).Width) / 2, 0), PosY)
            If FontUsed IsNot FontToPrint Then FontUsed.Dispose()
            PrintStringMaxWidth = True
        Catch ex As Exception
            ' Failures from measuring, font creation or drawing are reported and turned into a
            ' False result instead of stopping the print job.
            blad("Błąd drukowania", ex, Nothing, Nothing)
            PrintStringMaxWidth = False
        End Try

    End Function

End Class
