Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports System.Drawing.Drawing2D

Partial Public Class Wspolne_RALSAZA
    ''' <summary>
    ''' Funkcja weryfikuje poprawność licencji. Ustawia wartość zmiennej Form1.demo
    ''' </summary>
    ''' <param name="SplashScreen"></param>
    ''' <returns>Wersja demonstracyjna (Error jeżeli licencja jest niepoprawna)</returns>
    ''' <remarks></remarks>
    Public Shared Function ReadLicense(Optional ByVal pth As String = "", Optional ByVal SplashScreen As Boolean = False) As Boolean

        ' WynikOK is the return value. It starts True and turns False only in two cases: a
        ' non-demo license whose permission version is too low, or a license file not accepted for
        ' this program.
        Dim WynikOK As Boolean = True
        Dim Sciezka As String = ""
        '====================================================
        'aktualizuje: Form1.Login_Serwis, Form1.Haslo_Serwis
        '====================================================
        Dim tmp_StrArr() As String
        Dim i As Integer
        ' CzyLicMoja becomes True in two cases: a decoded license carries a program number equal
        ' to Form1.ProgramNumer, or no license file exists at all. If it stays False, the caller
        ' gets the wrong-license error.
        Dim CzyLicMoja As Boolean = False
        Dim lstr1, lstr2, lstrKSS, lstrDEMO, lserwisowa, lstrPR, lpreselect As String 'stringi do sprawdzania parsowania
        ' xint receives the license's permission version. It is compared to Form1.WersjaUprawenien
        ' below and, when the whole check succeeds, written back into it.
        Dim xint, xintKsS, xdemo, lkasaserwis As Integer 'inty do parsowania
        Dim tmp_MAIN_demo_number As Integer
        Dim tmp_date As Date

        ' With no explicit path, the program looks for license.lic next to the executable. The
        ' executable path comes from command-line argument zero, with quotes stripped.
        If pth.Trim = "" Then
            Try
                ' If this throws, Sciezka stays empty. File.Exists then reports False and the
                ' method continues down the no-license demo branch.
                Sciezka = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(System.Environment.GetCommandLineArgs()(0).Replace("""", ""))) & "\license.lic"
                ' An overlong path is replaced by ".". That is a directory, not a file, so
                ' File.Exists fails and demo mode is chosen.
                If Sciezka.Length > 250 Then
                    Sciezka = "."
                End If
            Catch ex As Exception

            End Try

        Else
            Sciezka = pth.Trim

        End If

        ' A missing license file is not an error. It leads to demo mode in the Else branch further
        ' down.
        If File.Exists(Sciezka) Then
            'sprawdzam za obecności pliku licencji
            tmp_StrArr = File.ReadAllLines(Sciezka, System.Text.Encoding.GetEncoding(1250))

            ' Every line is decoded on its own with PassDeCodeLic, so a damaged line becomes ""
            ' without affecting the others. A file with fewer than four lines, or whose decoded
            ' first line is shorter than eight characters, skips all parsing and ends as a wrong
            ' license.
            For i = 0 To tmp_StrArr.Length - 1
                tmp_StrArr(i) = PassDeCodeLic(tmp_StrArr(i))
            Next

            '2023/04/12 ------------------------------------
            If tmp_StrArr.Length >= 4 AndAlso tmp_StrArr(0).Length >= 8 Then
                ' A first line starting with TRGTv2 selects the seven-line layout. If that prefix
                ' appears with any other line count, the older-format checks in the Else branch
                ' are applied instead.
                If Microsoft.VisualBasic.Left(tmp_StrArr(0), 6) = "TRGTv2" AndAlso tmp_StrArr.Length = 7 Then
                    '2023/04/28 - nowa wersja licencji TRGTv2
                    If tmp_StrArr(0).Length = 14 And tmp_StrArr(1).Length = 13 And tmp_StrArr(2).Length >= 3 And tmp_StrArr(3).Length >= 5 And tmp_StrArr(6).Length >= 4 Then

                        ' Layout of TRGTv2 line zero: six prefix characters, then a four-digit
                        ' program number, then a four-digit permission version, giving the exact
                        ' length 14. Line one holds an eight-digit ddmmyyyy date followed by a
                        ' five-digit license number, 13 characters in all.
                        lstr1 = tmp_StrArr(0).Substring(6, 4)
                        lstr2 = tmp_StrArr(0).Substring(10, 4)
                        lstrKSS = tmp_StrArr(1).Substring(0, 8)
                        lstrDEMO = tmp_StrArr(1).Substring(8, 5)
                        ' On line two, character zero is the demo flag, character one is the
                        ' SerwisInsert flag, and the rest, from index 2, is stored as Form1.oknip.
                        lserwisowa = tmp_StrArr(2).Substring(0, 1)
                        lstrPR = tmp_StrArr(2).Substring(1, 1)
                        ' The first four characters of line six are the station count. The rest of
                        ' that line is the service password.
                        lpreselect = tmp_StrArr(6).Substring(0, 4)

                        ' The numeric check runs before the UInt32 conversions, so ordinary
                        ' non-digit input is rejected quietly instead of reaching the Try. The
                        ' values are then stored in Integer variables; at most four or five
                        ' digits, they always fit.
                        If IsNumeric(lstr1) And IsNumeric(lstr2) And IsNumeric(lstrDEMO) And
                                IsNumeric(lserwisowa) And IsNumeric(lstrPR) And IsNumeric(lstrKSS) And
                                IsNumeric(lpreselect) Then
                            'jeżeli wszystko jest numeryczne

                            Try

                                ' The program number goes into tmp_MAIN_demo_number and the
                                ' permission version into xint. Only the program number decides
                                ' whether the file belongs to this program.
                                tmp_MAIN_demo_number = CType(lstr1, UInt32)
                                xint = CType(lstr2, UInt32)
                                xintKsS = CType(lstrDEMO, UInt32)
                                xdemo = CType(lserwisowa, UInt32)
                                lkasaserwis = CType(lstrPR, UInt32)
                                ' The eight date digits are rebuilt as dd/mm/yyyy and handed to
                                ' Str2Date in ddmmyyyy mode. The result becomes Form1.demodata.
                                tmp_date = Str2Date(lstrKSS.Substring(0, 2) & "/" & lstrKSS.Substring(2, 2) & "/" & lstrKSS.Substring(4, 4), Str2DateEnum.ddmmyyyy)

                                ' A license for a different program number sets nothing here.
                                ' CzyLicMoja stays False, which produces the wrong-license
                                ' message.
                                If tmp_MAIN_demo_number = Form1.ProgramNumer Then
                                    ' Microsoft.VisualBasic.Left caps each stored text field at a
                                    ' fixed width (100, 150, 20 and 50 characters). Longer license
                                    ' text is truncated rather than rejected.
                                    Form1.licnazwa = Microsoft.VisualBasic.Left(tmp_StrArr(3).Trim, 100)
                                    Form1.oknip = Microsoft.VisualBasic.Left(tmp_StrArr(2).Substring(2).Trim, 150)
                                    ' The length of line five is not checked above. If it is
                                    ' shorter than eight characters, Substring(8) throws, the
                                    ' Catch skips the remaining assignments, and CzyLicMoja stays
                                    ' False.
                                    Form1.Login_Serwis = Microsoft.VisualBasic.Left(tmp_StrArr(5).Substring(8).Trim.ToUpper, 20)
                                    CzyLicMoja = True
                                    Form1.Licencja_Numer = xintKsS
                                    Form1.demo = If(xdemo = 0, False, True)
                                    Form1.SerwisInsert = If(lkasaserwis = 0, False, True)
                                    Form1.demodata = tmp_date
                                    Form1.Haslo_Serwis = Microsoft.VisualBasic.Left(tmp_StrArr(6).Substring(4).Trim.ToUpper, 50)
                                    Form1.Master_Haslo_Serwis = Microsoft.VisualBasic.Left(tmp_StrArr(4).Trim, 50)
                                    ' lstrKSS is reused here. Line five begins with its own
                                    ' ddmmyyyy date, which becomes Form1.Data_Waznosci_Hasla.
                                    lstrKSS = tmp_StrArr(5).Substring(0, 8)
                                    tmp_date = Str2Date(lstrKSS.Substring(0, 2) & "/" & lstrKSS.Substring(2, 2) & "/" & lstrKSS.Substring(4, 4), Str2DateEnum.ddmmyyyy)
                                    Form1.Data_Waznosci_Hasla = tmp_date
                                    Form1.Liczba_Stanowisk = CType(lpreselect, UInt32)
                                End If

                            Catch ex As Exception

                            End Try

                        End If

                    End If

                Else

                    ' Older layout: line zero is exactly eight digits (program number then
                    ' permission version), and line three is exactly 50 characters. That line
                    ' splits into a 40-character name and a 10-character service login.
                    If tmp_StrArr(0).Length = 8 And tmp_StrArr(1).Length = 13 And tmp_StrArr(2).Length > 2 And tmp_StrArr(3).Length = 50 Then

                        ' The fields and their meaning match the TRGTv2 branch, just without the
                        ' six-character prefix. Line three replaces lines four to six as the
                        ' source of the name and login.
                        lstr1 = tmp_StrArr(0).Substring(0, 4)
                        lstr2 = tmp_StrArr(0).Substring(4, 4)
                        lstrKSS = tmp_StrArr(1).Substring(0, 8)
                        lstrDEMO = tmp_StrArr(1).Substring(8, 5)
                        lserwisowa = tmp_StrArr(2).Substring(0, 1)
                        lstrPR = tmp_StrArr(2).Substring(1, 1)

                        If IsNumeric(lstr1) And IsNumeric(lstr2) And IsNumeric(lstrDEMO) And IsNumeric(lserwisowa) And IsNumeric(lstrPR) And IsNumeric(lstrKSS) Then
                            'jeżeli wszystko jest numeryczne

                            Try

                                tmp_MAIN_demo_number = CType(lstr1, UInt32)
                                xint = CType(lstr2, UInt32)
                                xintKsS = CType(lstrDEMO, UInt32)
                                xdemo = CType(lserwisowa, UInt32)
                                lkasaserwis = CType(lstrPR, UInt32)
                                tmp_date = Str2Date(lstrKSS.Substring(0, 2) & "/" & lstrKSS.Substring(2, 2) & "/" & lstrKSS.Substring(4, 4), Str2DateEnum.ddmmyyyy)

                                If tmp_MAIN_demo_number = Form1.ProgramNumer Then
                                    ' Fixed-width slicing is safe here because line three was
                                    ' checked to be exactly 50 characters long. The older layout
                                    ' never sets the service password, master password, password
                                    ' expiry or station count, so those Form1 fields keep their
                                    ' previous values.
                                    Form1.licnazwa = tmp_StrArr(3).Substring(0, 40).Trim
                                    Form1.oknip = tmp_StrArr(2).Substring(2).Trim
                                    Form1.Login_Serwis = tmp_StrArr(3).Substring(40, 10).Trim.ToUpper
                                    CzyLicMoja = True
                                    Form1.Licencja_Numer = xintKsS
                                    Form1.demo = If(xdemo = 0, False, True)
                                    Form1.SerwisInsert = If(lkasaserwis = 0, False, True)
                                    Form1.demodata = tmp_date
                                End If

                            Catch ex As Exception

                            End Try

                        End If

                    End If

                End If
                '-----------------------------------------------

            End If

        Else
            ' With no license file, the program runs as a demo. xint is set to the current
            ' Form1.WersjaUprawenien, so the version check is skipped and the final write-back
            ' leaves the value unchanged.
            CzyLicMoja = True
            Form1.demo = True
            xint = Form1.WersjaUprawenien

        End If

        If CzyLicMoja Then

            ' The version check applies only to non-demo licenses. Example: a license version 3
            ' against WersjaUprawenien 5 fails; version 7 passes and raises WersjaUprawenien to 7.
            ' SplashScreen suppresses only this message.
            If Not Form1.demo And xint < Form1.WersjaUprawenien Then
                If SplashScreen = False Then
                    Call blad("Wersja uprawnień zbyt niska aby uruchomić program. Należy wykupić aktualizację programu.", Nothing, Nothing, Nothing)
                End If
                WynikOK = False

            End If
        Else
            ' This message is shown even when SplashScreen is True. Causes include a wrong program
            ' number, a malformed or undecodable file, and an exception during parsing.
            Call blad("Błędny plik licencji lub nie od tego programu !", Nothing, Nothing, Nothing) 'jeżeli licencja jest od innego programu
            WynikOK = False

        End If

        ' Only a successful check overwrites the required version with the licensed one. A
        ' rejected license leaves Form1.WersjaUprawenien as it was.
        If WynikOK Then Form1.WersjaUprawenien = xint

        ' True means the license was accepted. Whether the program runs as a demo is reported
        ' separately, through Form1.demo.
        Return WynikOK

    End Function
    ''' <summary>
    ''' Funkcja odszyfrowuje tekst ktory jest w pliku typu LIC
    ''' Jeszeli zdekodowanie nie powiedzie sie zwraca pusty string
    ''' </summary>
    ''' <param name="ps">tekst do odszyfrowania</param>
    ''' <returns>zwraca zdekodowany string</returns>
    ''' <remarks>JEST TAKA SAMA W WSZYSTKICH PROGRAMACH GDZIE UZYWANA JEST KONWERSJA STRINGA NA MD5</remarks>
    Public Shared Function PassDeCodeLic(ByVal ps As String) As String
        ' Every intermediate value is a Byte. Any step that goes below 0 or above 255 throws an
        ' OverflowException, and the Catch turns that into an empty result.
        Dim n, n2, n3, miejsce, MD5_LENGHT As Byte
        Dim k As Short
        Dim Result As String = ""

        Dim Rn As New System.Random

        Try
            ' The first four characters form a header. Character zero is the base, and characters
            ' one, three and two, each minus the base, give the hundreds, tens and units of the
            ' decoded length.
            If ps.Length < 4 Then Return ""

            n = Asc(ps.Substring(0, 1))
            n2 = CType(Asc(ps.Substring(1, 1)) - n, Byte)
            n3 = CType(Asc(ps.Substring(3, 1)) - n, Byte)
            miejsce = CType(Asc(ps.Substring(2, 1)) - n, Byte)
            ' Example: a header with base code 65 and offsets 0, 3 and 1 (characters one, three
            ' and two) gives a decoded length of 0*100 + 3*10 + 1 = 31. A length above 255 cannot
            ' be stored in the Byte and yields "".
            MD5_LENGHT = n2 * 100 + n3 * 10 + miejsce

            k = 4
            ' Each decoded character uses two input characters after the header. The input must
            ' therefore be at least 4 + 2*length characters long; anything beyond that is ignored.
            If ps.Length < (MD5_LENGHT * 2) + 4 Then Return ""

            ' The loop stops as soon as exactly MD5_LENGHT characters have been produced. A
            ' declared length of zero returns "" without reading any pairs.
            While Result.Length < MD5_LENGHT
                n3 = Asc(ps.Substring(k, 1))

                ' Each pair (a, b) decodes to the character with code (a - 32) + (b - 32).
                ' Example: codes 65 and 33 give 33 + 1 = 34. A character below code 32, or a sum
                ' above 255, throws and makes the whole result "".
                miejsce = Asc(ps.Substring(k + 1, 1))
                n = CType(miejsce - 32, Byte)
                n2 = CType(n3 - 32 + n, Byte)

                Result = Result & Chr(n2)
                k += 2
            End While

        Catch ex As Exception
            Result = ""
        End Try
        Return Result

    End Function
    ''' <summary>
    ''' Funkcja służąca do kopiowania DatagridView do schowka windows
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' [09/09/2011]    Optymalizacja kopiowania (wyłączanie formatoawnia liczby dcimal i int)
    ''' </history>
    Public Shared Function kopiuj_grid_do_schowka(ByVal grid As DataGridView, Optional ByVal z_formatowaniem As Boolean = False) As Boolean
        Dim wynik As Boolean = True
        Dim oldCurrentCell As DataGridViewCell
        Dim dc As DataGridViewColumn
        Dim grid_select_mode As DataGridViewSelectionMode
        Dim grid_multiselect_mode As Boolean
        Dim tekstHTML As String = ""
        Dim tekstTXT As String = ""


        ' These two parallel arrays record the name and original Format string of every column
        ' changed below, so the formats can be restored after copying.
        Dim cols_name() As String = Nothing 'kolumny dziesiątnkowe, do zmiany formatu
        Dim cols_values() As String = Nothing 'wartość formatu zapamiętana
        Dim j As Integer = 0
        Dim col_cnt As Integer = 0

        Try


            ' The current cell, MultiSelect and SelectionMode are saved because SelectAll and
            ' FullRowSelect change them. They are put back after the copy.
            If Not grid.CurrentCell Is Nothing Then
                oldCurrentCell = grid.CurrentCell
            Else
                oldCurrentCell = Nothing
            End If
            grid_multiselect_mode = grid.MultiSelect
            grid_select_mode = grid.SelectionMode
            ' FullRowSelect is needed because the copy only happens when SelectedRows is
            ' non-empty. That collection stays empty under cell selection.
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect

            ' When z_formatowaniem is False, every visible integer or decimal column is switched
            ' to "0.00" during the copy. Integer values therefore appear with two decimals, for
            ' example 5 becomes 5.00.
            If z_formatowaniem = False Then
                For Each dc In grid.Columns
                    ' ValueType is read without a null check. Only ExternalException is caught
                    ' below, so any other exception from this loop reaches the caller.
                    If dc.Visible = True And (dc.ValueType.ToString.Contains("System.Int") Or dc.ValueType.ToString = "System.Decimal") Then
                        col_cnt += 1
                        ReDim Preserve cols_name(col_cnt - 1)
                        ReDim Preserve cols_values(col_cnt - 1)
                        cols_name(col_cnt - 1) = dc.Name
                        cols_values(col_cnt - 1) = dc.DefaultCellStyle.Format
                        ' The previous Format is saved in cols_values before it is overwritten.
                        dc.DefaultCellStyle.Format = "0.00"
                    End If

                Next

            End If


            grid.MultiSelect = True
            grid.SelectAll()

            ' With header text always included, the clipboard receives two versions of the same
            ' selection: Unicode text and ANSI text. Both go into a single DataObject, so pasting
            ' targets can pick either.
            If grid.SelectedRows.Count > 0 Then
                grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                tekstHTML = CStr(grid.GetClipboardContent.GetData(DataFormats.UnicodeText))

                tekstTXT = CStr(grid.GetClipboardContent.GetData(DataFormats.Text))
                Dim dataObj As DataObject = New DataObject(DataFormats.UnicodeText, tekstHTML)
                dataObj.SetData(DataFormats.Text, tekstTXT)
                Clipboard.SetDataObject(dataObj)

            End If

            ' Formats are restored before the selection is cleared, using the column names
            ' captured earlier. If the grid had no numeric visible columns, cols_name is still
            ' Nothing and nothing is done.
            If Not z_formatowaniem And Not cols_name Is Nothing Then
                For j = 0 To cols_name.Length - 1
                    grid.Columns(cols_name(j)).DefaultCellStyle.Format = cols_values(j)
                Next
            End If

            ' The original selection settings and the previous current cell are restored, so the
            ' copy leaves the user's view as it was.
            grid.ClearSelection()
            grid.MultiSelect = grid_multiselect_mode
            grid.SelectionMode = grid_select_mode
            If Not oldCurrentCell Is Nothing Then
                grid.CurrentCell = oldCurrentCell
            End If
            wynik = True

            grid.Focus()
            Application.DoEvents()

        Catch ee As System.Runtime.InteropServices.ExternalException
            ' Clipboard failures surface as ExternalException. They make the function return
            ' False, and the restore steps above are skipped.
            wynik = False

        End Try


        Return wynik
    End Function
    ''' <summary>
    ''' Funkcja czytająca element xml do stieringa.
    ''' Zwraca wartośc elementu lub "".
    ''' </summary>
    ''' <param name="xml">Wezeł xmlNode</param>
    ''' <param name="co">Symbol szukanego elementu</param>
    ''' <returns>Strnig</returns>
    ''' <remarks></remarks>
    Public Shared Function FindDataXml(ByVal xml As XmlNode, ByVal co As String) As String
        Dim XM As XmlNode
        Dim wynik As String = ""
        Try
            ' Only direct children are searched, not deeper descendants. Names are compared
            ' case-insensitively, and the first match wins. A null node or no match returns "".
            If Not xml Is Nothing AndAlso xml.ChildNodes.Count > 0 Then
                For Each XM In xml.ChildNodes
                    If XM.Name.ToUpper = co.ToUpper Then
                        wynik = XM.InnerText
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return wynik
    End Function
    ''' <summary>
    ''' Funkcja czytająca element xml do stieringa. Szuka w atrubutach !
    ''' Zwraca wartośc elementu lub "".
    ''' </summary>
    ''' <param name="xml">Wezeł xmlNode</param>
    ''' <param name="co">Symbol szukanego elementu</param>
    ''' <returns>Strnig</returns>
    ''' <remarks></remarks>
    Public Shared Function FindDataXmlAttribute(ByVal xml As XmlNode, ByVal co As String) As String
        Dim xa As XmlAttribute
        Dim wynik As String = ""
        Try
            ' For nodes that are not elements, Attributes is Nothing. The resulting exception is
            ' swallowed and "" is returned.
            If Not xml Is Nothing AndAlso xml.Attributes.Count > 0 Then

                For Each xa In xml.Attributes
                    If xa.Name.ToUpper = co.ToUpper Then
                        wynik = xa.Value
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return wynik
    End Function
    'xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx
    'TYP ATRYBUT XML 
    'INT32 = INTEGER
    'SINGLE = DECIMAL
    'BOOLEAN = Y/T/1/N/F/0
    '"yyyyMMdd" DATE
    '"RRRRMMDD"
    '"DDMMRRRR"
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Integer) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ' The Integer overload sets Result to -1 whenever it returns False, for a missing,
        ' non-numeric or overflowing value. Callers should test the return value, not the -1.
        ts = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = -1
            Return False
        ElseIf IsNumeric(ts) = False Then
            Result = -1
            Return False
        Else
            Try
                Result = CInt(ts)
                r = True
            Catch ex As Exception
                Result = -1
            End Try
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Decimal) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ' Dots are turned into commas before IsNumeric and CDec, which parse with the current
        ' culture. The input is therefore expected to use a comma as the decimal separator.
        ts = FindDataXmlAttribute(xml, XmlName).Trim.Replace(".", ",")
        If String.IsNullOrEmpty(ts) Then
            Result = -1
            Return False
        ElseIf IsNumeric(ts) = False Then
            Result = -1
            Return False
        Else
            Try
                Result = CDec(ts)
                r = True
            Catch ex As Exception
                Result = -1
            End Try
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Boolean) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ts = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = False
            Return False
        Else
            ' Only the exact upper-case tokens Y, T, 1, N, F and 0 are recognised. Any other
            ' non-empty value returns False and leaves the caller's Result unchanged.
            If ts = "Y" Or ts = "T" Or ts = "1" Then
                Result = True
                r = True
            End If
            If ts = "N" Or ts = "F" Or ts = "0" Then
                Result = False
                r = True
            End If
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As DateTime, Optional ByVal DataType As Str2DateEnum = Str2DateEnum.yyyymmdd) As Boolean
        Dim ts As String = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = Nothing
            Return False
        Else
            ' Success means Str2Date returned something other than the default DateTime. A value
            ' that parses to that default counts as a failure.
            Result = Str2Date(ts, DataType)
            Return (Result <> Nothing)
        End If
    End Function
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As String) As Boolean
        ' The trimmed attribute text is returned through Result even when empty. The return value
        ' tells whether any text was found.
        Result = FindDataXmlAttribute(xml, XmlName).Trim
        Return (Not String.IsNullOrEmpty(Result))
    End Function
    '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Integer) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ' These overloads mirror the attribute versions above but read the InnerText of the first
        ' matching child element through FindDataXml. They follow the same -1, False and
        ' default-date conventions.
        ts = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = -1
            Return False
        ElseIf IsNumeric(ts) = False Then
            Result = -1
            Return False
        Else
            Try
                Result = CInt(ts)
                r = True
            Catch ex As Exception
                Result = -1
            End Try
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Decimal) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ' Same dot-to-comma conversion as the attribute version, applied to the child element's
        ' text.
        ts = FindDataXml(xml, XmlName).Trim.Replace(".", ",")
        If String.IsNullOrEmpty(ts) Then
            Result = -1
            Return False
        ElseIf IsNumeric(ts) = False Then
            Result = -1
            Return False
        Else
            Try
                Result = CDec(ts)
                r = True
            Catch ex As Exception
                Result = -1
            End Try
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Boolean) As Boolean
        Dim ts As String
        Dim r As Boolean = False
        ts = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = False
            Return False
        Else
            ' Unrecognised tokens leave Result untouched and return False, exactly as in the
            ' attribute overload.
            If ts = "Y" Or ts = "T" Or ts = "1" Then
                Result = True
                r = True
            End If
            If ts = "N" Or ts = "F" Or ts = "0" Then
                Result = False
                r = True
            End If
            Return r
        End If
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As DateTime, Optional ByVal DataType As Str2DateEnum = Str2DateEnum.yyyymmdd) As Boolean
        Dim ts As String = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(ts) Then
            Result = Nothing
            Return False
        Else
            ' The date format defaults to yyyymmdd. Callers pass another Str2DateEnum value for
            ' other layouts.
            Result = Str2Date(ts, DataType)
            Return (Result <> Nothing)
        End If
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As String) As Boolean
        Result = FindDataXml(xml, XmlName).Trim
        Return (Not String.IsNullOrEmpty(Result))
    End Function

    ''' <summary>
    ''' Funkcja czytająca podelement xml do stieringa.
    ''' Zwraca wartośc elementu lub "".
    ''' </summary>
    ''' <param name="xml">Element xmlNode</param>
    ''' <param name="co">Symbol szukanego podelementu</param>
    ''' <returns>XmlNode</returns>
    ''' <remarks></remarks>
    Public Shared Function FindDataSubXml(ByVal xml As XmlNode, ByVal co As String) As XmlNode
        Dim i As Integer
        Dim wynik As XmlNode = Nothing
        Try
            ' Returns the matching child node itself, not its text. The first direct child whose
            ' name matches case-insensitively is used, and Nothing is returned when there is no
            ' match or the input node is Nothing.
            If Not xml Is Nothing AndAlso xml.ChildNodes.Count >= 1 Then
                For i = 0 To xml.ChildNodes.Count - 1
                    If xml.ChildNodes(i).Name.ToUpper = co.ToUpper Then
                        wynik = xml.ChildNodes(i)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return wynik
    End Function
    ''' <summary>
    ''' Zwraca zawartosc pola w stringu Connectionstring
    ''' przypadek = innitStringValue(ModulPerla_ConStr, "Integrated Security=")
    ''' </summary>
    ''' <param name="ConStr">String z którego ma pobrać zawartość pola</param>
    ''' <param name="OptStr">Pole o jakie chodzi</param>
    ''' <returns>Zwraca zawartość pola</returns>
    ''' <remarks></remarks>
    Public Shared Function InitStringValue(ByVal ConStr As String, ByVal OptStr As String) As String
        Dim wx As Integer
        Dim result As String = ""
        Dim tmp As String
        ' The key is found case-insensitively anywhere in the string, and the value runs to the
        ' next semicolon. Example: "Server=db;Integrated Security=True;" with key "Integrated
        ' Security=" gives "True". A missing key returns "".
        wx = ConStr.IndexOf(OptStr, StringComparison.OrdinalIgnoreCase)
        If wx >= 0 And ConStr.Length >= (wx + OptStr.Length) Then
            'znaleziono napis od wx
            tmp = ConStr.Substring(wx + OptStr.Length)
            ' Without a following semicolon, the rest of the string is taken as the value. The
            ' result is trimmed in both cases.
            wx = tmp.IndexOf(";") 'szukam średnika
            If wx >= 0 Then
                'jezeli jest średnik na koncu to kasuje wszystko od sredniak
                result = Microsoft.VisualBasic.Left(tmp, wx)
            Else
                'innaczej wyslam całość
                result = tmp
            End If
        End If
        ' The trimmed value is returned, or "" when the key was not found.
        Return result.Trim
    End Function
    'TIPY
    ''' <summary>
    ''' Zwraca pozycje kontrolki względem formularza nadzędnego
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ControlXYRelativeTopMost(ByVal obj As Control) As Drawing.Point
        Dim ps As Drawing.Point
        Dim tp As Control = Nothing
        ' The control's own position is relative to its parent. Adding each ancestor's Location
        ' converts it into coordinates within the top-level form's client area.
        Dim xx As Integer = obj.Location.X
        Dim yy As Integer = obj.Location.Y
        tp = obj.Parent

        ' The walk stops at the first ancestor whose Name equals the top-level control's Name;
        ' that form's own Location is not added. obj must have a parent chain reaching that form,
        ' otherwise tp becomes Nothing and an exception follows.
        Do Until StrComp(tp.Name, obj.TopLevelControl.Name) = 0   'jeżeli doszedłem do najwyższego formularza
            xx = xx + tp.Location.X
            yy = yy + tp.Location.Y
            tp = tp.Parent

        Loop
        ps = New Drawing.Point(xx, yy)
        Return ps
    End Function
    ''' <summary>
    ''' Funkcja wyswietla dymek zawezony do komedki, i Y o rozmiar komórki
    ''' </summary>
    ''' <param name="DgvObj">Obiekt DataGridView</param>
    ''' <param name="WinFormToolTip">Obiekt ToolTip</param>
    ''' <param name="tekst">Tresc podpowiedzi</param>
    ''' <param name="CellDisp">Komórka w której wyświetlać</param>
    ''' <param name="PodzielSlowa"></param>
    ''' <remarks></remarks>
    Public Shared Sub TipShowUniGridCell(ByVal DgvObj As DataGridView, ByVal WinFormToolTip As ToolTip, ByVal tekst As String, ByVal CellDisp As DataGridViewCell, Optional ByVal PodzielSlowa As Boolean = True)
        ' A missing grid, cell or ToolTip ends the method silently, without showing anything.
        If DgvObj Is Nothing Then Exit Sub
        If CellDisp Is Nothing Then Exit Sub

        If Not WinFormToolTip Is Nothing Then
            WinFormToolTip.IsBalloon = True
            WinFormToolTip.UseAnimation = True
            WinFormToolTip.UseFading = True

            Dim txt As String = tekst
            Dim Napis As String
            Dim Poz As System.Drawing.Point
            ' The cell rectangle is relative to the grid. Adding the grid's offset within the form
            ' converts it to form coordinates.
            Dim rc As Rectangle = DgvObj.GetCellDisplayRectangle(CellDisp.ColumnIndex, CellDisp.RowIndex, True)


            Poz = ControlXYRelativeTopMost(DgvObj)

            If PodzielSlowa = True Then
                ' Line breaks become spaces, and then each non-empty word is put on its own line.
                ' The result is a narrow, one-word-per-line balloon.
                txt = tekst.Replace(ChrW(13), " ").Replace(ChrW(10), " ")
                Dim tmpstr() As String = txt.Split(New [Char]() {" "c})
                txt = ""
                For Each Napis In tmpstr
                    If Not String.IsNullOrEmpty(Napis.Trim) Then
                        txt = txt & Napis & NewLine()
                    End If
                Next

            End If

            ' The anchor is the horizontal centre of the cell, half a cell height below its bottom
            ' edge. Example: grid at (10,20) with a cell rect X=100, Y=40, W=80, H=20 gives
            ' 10+100+40 = 150 and 20+40+30 = 90. The tip is shown for 1 ms, then again for 5000
            ' ms.
            WinFormToolTip.Show(txt, DgvObj.TopLevelControl, CInt(Poz.X + rc.X + Int(rc.Width / 2)), CInt(Poz.Y + rc.Y + rc.Height * 1.5), 1)
            WinFormToolTip.Show(txt, DgvObj.TopLevelControl, CInt(Poz.X + rc.X + Int(rc.Width / 2)), CInt(Poz.Y + rc.Y + rc.Height * 1.5), 5000)

        End If

    End Sub

    ''' <summary>
    ''' Pokazuje tooltip jaki chcę przy kontrolce pod spodem
    ''' </summary>
    ''' <param name="obj">Kontrolka na której chcę pokazać tooltip (wyświeli się TOC - jeżeli obiekt podlega formularzowi MDI)</param>
    ''' <param name="tekst">Tekst który chcę przekazać</param>
    ''' <param name="WinFormToolTip">ToolTip Obiekt</param>
    ''' <remarks></remarks>
    Public Shared Sub TipShowUni(ByVal obj As Control, ByVal WinFormToolTip As ToolTip, ByVal tekst As String, Optional ByVal PodzielSlowa As Boolean = True, Optional ByVal MnoznikWysokosci As Decimal = 1.5)

        Dim Napis As String
        Dim tmpstr() As String
        Dim txt As String
        Dim Poz As System.Drawing.Point
        Dim wynik As Integer

        ' Unlike the grid-cell version, this method has no null checks. obj, its top-level form
        ' and WinFormToolTip must all exist.
        WinFormToolTip.IsBalloon = True
        WinFormToolTip.UseAnimation = True
        WinFormToolTip.UseFading = True

        txt = tekst

        Poz = ControlXYRelativeTopMost(obj)
        If PodzielSlowa = True Then
            ' Same one-word-per-line wrapping as in TipShowUniGridCell, applied when PodzielSlowa
            ' is True.
            txt = tekst.Replace(ChrW(13), " ").Replace(ChrW(10), " ")

            tmpstr = txt.Split(New [Char]() {" "c})
            txt = ""
            For Each Napis In tmpstr
                If Not String.IsNullOrEmpty(Napis.Trim) Then
                    txt = txt & Napis & NewLine()
                End If
            Next

        End If


        ' Runtime types whose full name contains DataGridView get a fixed offset of 40 pixels
        ' below the control's top. Other controls are offset by MnoznikWysokosci times their
        ' height.
        If obj.GetType().ToString.Contains("DataGridView") Then
            wynik = Poz.Y + 40
            If wynik > obj.TopLevelControl.Height Then
                wynik = Poz.Y + obj.Size.Height
            End If
        Else
            ' Example: a control at Y=300 with height 20 and multiplier 1.5 gives 330. If the form
            ' is only 320 high, the tip falls back to 300+20 = 320, the control's bottom edge.
            wynik = Poz.Y + MnoznikWysokosci * obj.Size.Height
            If wynik > obj.TopLevelControl.Height Then
                wynik = Poz.Y + obj.Size.Height
            End If
        End If

        ' The tip is centred horizontally on the control and shown briefly, then again for five
        ' seconds.
        WinFormToolTip.Show(txt, obj.TopLevelControl, CInt(Poz.X + obj.Size.Width / 2), wynik, 1)
        WinFormToolTip.Show(txt, obj.TopLevelControl, CInt(Poz.X + obj.Size.Width / 2), wynik, 5000)
    End Sub
    ''' <summary>
    ''' Jeden ToolTip na wątek dla TipShowUni bez podanego ToolTipa (tworzony przy pierwszym użyciu).
    ''' </summary>
    <ThreadStatic> Private Shared TipUniWspolny As ToolTip
    Public Shared Sub TipShowUni(ByVal obj As Control, ByVal tekst As String, Optional ByVal PodzielSlowa As Boolean = True, Optional ByVal MnoznikWysokosci As Decimal = 1.5)

        ' Each thread creates its own shared ToolTip on first use, through the ThreadStatic field.
        ' Later calls on the same thread reuse it.
        If TipUniWspolny Is Nothing Then TipUniWspolny = New ToolTip
        Call TipShowUni(obj, TipUniWspolny, tekst, PodzielSlowa, MnoznikWysokosci)


    End Sub
    ''' <summary>
    ''' Funkcja sprawdza, czy na końcu stringa znajduje się znak biały.
    ''' </summary>
    ''' <param name="strText">Tekst do sprawdzenia.</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function StrIsLastCharWhite(ByVal strText As String) As Boolean
        Dim tmpChar As Char
        Dim Wynik As Boolean = False
        ' "White" here means only the characters . , ; and -. A trailing space returns False, and
        ' so does an empty string.
        If strText.Length >= 1 Then
            tmpChar = Strings.Right(strText, 1)
            If tmpChar = "." Or tmpChar = "," Or tmpChar = ";" Or tmpChar = "-" Then Wynik = True
        End If
        Return Wynik
    End Function
    ''' <summary>
    ''' Funkcja z ciągu znaków rozdzielonych przecinkami/kropkami/spacjami itp. wycina poszczególne
    ''' słowa wraz z ich separatorami (znakami białymi) tak aby linia kończyła się separatorem.
    ''' NP. "Abcd ggg, 123!#w" -> "Abcd", "ggg,", "123!#w"
    ''' </summary>
    ''' <param name="strTmp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StrSplitWhiteCharacters(ByVal strTmp As String) As String()
        Dim i, j As Integer
        Dim tmpCh As Char
        Dim tmpStr, tmpStr2 As String
        ' Split with no arguments breaks on any whitespace. Each piece is then cut again after
        ' every . , ; or - character, which stays attached to the word before it.
        Dim strArr As String() = strTmp.Split()
        Dim strArrOut As New List(Of String)

        strArrOut.Clear()

        For i = 0 To strArr.Length - 1
            tmpStr = strArr(i).Trim
            If tmpStr.Length > 0 Then
                j = 0
                tmpStr2 = ""
                ' Example: "ab,cd. e" gives "ab,", "cd.", "e", and "a,,b" gives "a,", ",", "b".
                ' Any text left after the last separator is added as its own piece.
                Do While j <= tmpStr.Length - 1
                    tmpCh = tmpStr(j)
                    tmpStr2 = tmpStr2 & tmpCh
                    If tmpCh = "." Or tmpCh = "," Or tmpCh = ";" Or tmpCh = "-" Then
                        strArrOut.Add(tmpStr2)
                        tmpStr2 = ""
                    End If
                    j = j + 1
                Loop
                If tmpStr2.Length > 0 Then strArrOut.Add(tmpStr2)
            End If
        Next
        ' Empty or all-whitespace input returns an array with a single "" instead of an empty
        ' array.
        If strArrOut.Count = 0 Then strArrOut.Add("")
        Return strArrOut.ToArray
    End Function
End Class
