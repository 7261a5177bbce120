' Shows a modal, filterable grid of documents read from SQL Server and returns the documents the
' user picks. A caller goes through GTDokListInit, which builds the form and runs InitDokList to
' set up the filter pickers (period, warehouse, document type, flag, category, order status,
' reservation) and the fixed part of the query. It then shows the dialog and hands back
' ZaznaczoneDok if OK was pressed. Every picker change calls lk_Odswiez_LinkClicked, which runs
' UstawDGV to rebuild the WHERE clause, reload DtDok and set up the grid columns again.
' CellFormatting paints status, type and flag icons into placeholder columns from bitmap strips
' loaded once in InitDokList, and PrgInit blocks refreshes and grid actions while a load is
' running.
Imports System.IO
Imports System.Data.SqlClient
''' <summary>
''' Meant to be opened through GTDokListInit; its outcome lives in ZaznaczoneDok and WynikOK, which
''' that method reads after ShowDialog returns.
''' </summary>
Public Class GT_DokList

    ' Typy Public
    Public Structure StrDokResult
        ''' <summary>
        ''' One chosen document, copied out of a DataTable or grid row by bt_Ok_Click; PlatnikId and
        ''' OdbiorcaId hold -1 when the database value is null.
        ''' </summary>
        Dim DokId As Integer
        Dim DokTyp As Integer
        Dim DokPodTyp As Integer
        Dim DataWyst As DateTime
        ''' <summary>
        ''' Taken from the Dokum column (dok_NrPelny), while Nr comes separately from dok_Nr.
        ''' </summary>
        Dim NrPelny As String
        Dim Nr As Integer
        Dim PlatnikId As Integer
        Dim OdbiorcaId As Integer
        Dim MagId As Integer
    End Structure
    ''' <summary>
    ''' Decides how the TypDok codes passed to GTDokListInit are read: as plain dok_Typ values, as
    ''' DokTypCombo values, or as plain types that pull in every subtype of the fixed table.
    ''' </summary>
    Public Enum RodzajWyboruDokumentowEnum
        ''' <summary>
        ''' TypDok {2} gives only the subtype-0 entry FS, and the grid filters on D.dok_Typ.
        ''' </summary>
        GlownyTypDokumentu = 0
        ''' <summary>
        ''' TypDok {131073} (2 * 65536 + 1) gives only FSd, and the grid filters on combined
        ''' type/subtype ids.
        ''' </summary>
        PodtypyDokumentow = 1
        ''' <summary>
        ''' TypDok {2} gives all six type-2 entries (FS, FSd, FSz, FSzal, FSzc, FSzk); the pickers
        ''' then use combined ids just as in PodtypyDokumentow.
        ''' </summary>
        GlownyTypDokumentuZaladujPodtypy = 2
    End Enum
    ''' <summary>
    ''' One row of the fixed document type table built by LoadDokHTypAll.
    ''' </summary>
    Public Structure StrDokTyp
        Dim DokTyp As Integer
        Dim DokPodTyp As Integer
        ''' <summary>
        ''' Type and subtype packed into one integer as DokTyp * 65536 + DokPodTyp, for example 16
        ''' and 1 give 1048577.
        ''' </summary>
        Dim DokTypCombo As Integer
        Dim Opis As String
        Dim Mnemonik As String
        ''' <summary>
        ''' Flag group id for this document type; it selects which flags are loaded and is also the
        ''' index into FlagiMnem.
        ''' </summary>
        Dim IdFlagi As Integer
    End Structure
    ' ++++++++++++++++++++++++++
    ' +++ Metody Wewnętrzne +++
    ' ++++++++++++++++++++++++++
    ' Zmienne Public
    Friend ZaznaczoneDok As New List(Of StrDokResult)
    ''' <summary>
    ''' Set to True only by bt_Ok_Click, so closing the window any other way leaves the result
    ''' empty.
    ''' </summary>
    Friend WynikOK As Boolean = False
    ' Zmienne Private/protect
    Private MySqlConn As SqlConnection
    ''' <summary>
    ''' Filled by UstawDGV and bound to dgv_dok; its DefaultView carries the F8 quick-search filter,
    ''' and its Zaznacz column holds the checkbox state that bt_Ok_Click reads in multi-select mode.
    ''' </summary>
    Private DtDok As New DataTable
    ''' <summary>
    ''' Flags of the currently loaded flag groups; each flg_Text is prefixed with its group
    ''' mnemonic, and UstawDGV uses the rows to turn the chosen flg_id into a flg_Numer for the
    ''' WHERE clause.
    ''' </summary>
    Private DtFlagi As New DataTable
    ''' <summary>
    ''' Document categories with kat_Typ=2, read once in InitDokList to fill cmbM_Kat.
    ''' </summary>
    Private DtKat As New DataTable
    ''' <summary>
    ''' The pickers below are bound to link labels in InitDokList, and each one is given
    ''' lk_Odswiez_LinkClicked as its change callback, so any change reloads the grid.
    ''' </summary>
    Private ReadOnly CmbM_Okres As New GT_WyborDaty
    Private ReadOnly CmbM_Mag As New GT_WyborMagazynu
    Private ReadOnly cmbM_Kat As New ComboMenuBox
    Private ReadOnly cmbM_Flaga As New ComboMenuBox
    Private ReadOnly cmbM_Status As New ComboMenuBox
    Private ReadOnly cmbM_Rezerwacja As New ComboMenuBox
    ''' <summary>
    ''' Option ids are DokTyp when TypGlownyDok is True and DokTypCombo otherwise; UstawDGV compares
    ''' them against the same kind of value in SQL.
    ''' </summary>
    Private ReadOnly opc_TypDok As New Wybor_Opcji
    ''' <summary>
    ''' These visibility switches are copied from the InitDokList parameters and read by UstawDGV
    ''' each time it sets up the columns, because the columns are rebuilt on every reload.
    ''' </summary>
    Private DokUwagiWidoczne As Boolean = False
    Private DokKategoriaWidoczne As Boolean = False
    Private DokStatusWidoczne As Boolean = False
    Private DokFlagiWidoczne As Boolean = False               ' Czy flagi na dokumentach mają być widoczne
    Private DokNrOrygWidoczne As Boolean = False
    Private DokMultiWybor As Boolean = False
    Private DokPokazOdbiorce As Boolean = False
    ''' <summary>
    ''' True only when every requested type is an order (ZK or ZD); it enables the status filter in
    ''' UstawDGV.
    ''' </summary>
    Private StanZKZDWidoczne As Boolean = False
    ''' <summary>
    ''' True only for customer-order lists (ZK without ZD); it enables the reservation filter and
    ''' the R column.
    ''' </summary>
    Private StanZKRezerwWidoczne As Boolean = False
    ''' <summary>
    ''' Registry value name under which the chosen period is read at init and saved on close, so
    ''' different callers can remember different periods.
    ''' </summary>
    Private LRegNameOkres As String = "DokWybrOkr"
    ''' <summary>
    ''' Built once at the end of InitDokList; UstawDGV appends the WHERE clause and sqlDokOrder to
    ''' it on every load.
    ''' </summary>
    Private sqlDok As String = ""                ' Sql do pobrania listy ruchow
    Private sqlDokOrder As String = ""           ' Sql Order by do pobrania listy
    ''' <summary>
    ''' Comma-separated flag group ids such as "8, 9", built by ZaladujFlagi; InitDokList copies the
    ''' value into the flag join of sqlDok, so ZaladujFlagi has to run before sqlDok is assembled.
    ''' </summary>
    Private sqlIdGrupyFlag As String = ""         ' Id grupy flag do odczytu liści flag
    ''' <summary>
    ''' Extra condition from the caller, appended verbatim after " AND " in UstawDGV when it is not
    ''' blank.
    ''' </summary>
    Private SQLWhereOpt As String = ""
    ''' <summary>
    ''' Guards refreshes and grid clicks: False until InitDokList succeeds, and switched off by
    ''' UstawDGV for the duration of each reload so callbacks fired meanwhile do nothing.
    ''' </summary>
    Private PrgInit As Boolean = False
    ''' <summary>
    ''' 101 slots, indexes 0 to 100; lookups use flg_Numer Mod 100, so slot 100 is never picked by
    ''' those lookups.
    ''' </summary>
    Private ReadOnly FlagaImage(100) As Bitmap               ' Obrazy Flag
    ''' <summary>
    ''' Indexed by the status code 0 to 10 worked out in dgv_dok_CellFormatting.
    ''' </summary>
    Private ReadOnly dokStatusImage(10) As Bitmap            ' Obrazy Statusów
    ''' <summary>
    ''' Indexed by the type icon code 0 to 24 worked out in dgv_dok_CellFormatting.
    ''' </summary>
    Private ReadOnly dokTypImage(24) As Bitmap               ' Obrazy typow
    Private ReadOnly PustyObraz As New Bitmap(1, 1)          ' Pusta komórka obrazka (Mono rysuje Nothing jako krzyżyk)
    ''' <summary>
    ''' True only in GlownyTypDokumentu mode; it decides whether type ids are plain dok_Typ values
    ''' or combined type/subtype values.
    ''' </summary>
    Private TypGlownyDok As Boolean = False
    ''' <summary>
    ''' The document types this dialog offers, from LoadDokHTypWybr; UstawDGV searches it to map
    ''' selected type ids back to flag groups.
    ''' </summary>
    Private LsDokTypWybr As New List(Of StrDokTyp)
    ''' <summary>
    ''' InitDokList changes this form's cursor, so the field must be set before that call, as
    ''' GTDokListInit does.
    ''' </summary>
    Private LWinForm As Form                ' Formularz z którego wywoływana jest ta procedura - używane do zmiany kursora myszy
    ''' <summary>
    ''' Type ids selected at the previous load; UstawDGV compares the current selection with it to
    ''' decide whether the flag list has to be rebuilt.
    ''' </summary>
    Private DokTypZaznacz() As Integer = {-1}
    ''' <summary>
    ''' Indexed by flag group id: group 8 gives "ZK", so a flag "Pilne" in group 8 is listed as
    ''' "(ZK) Pilne".
    ''' </summary>
    Private ReadOnly FlagiMnem() As String = {"", "Roz", "Wypl", "RachCP", "FS", "KFS", "PA", "ZW", "ZK", "ZD", "FZ", "KFZ", "WZ/RW/MM", "PZ/PW", "Kasa", "Bank", "KM"}
    ' ++++++++++++++++++++++++++
    ' +++ Metody Zewnętrzne +++
    ' ++++++++++++++++++++++++++
    ' Metody Public
    Public Shared Function GTDokListInit(WinForm As Form, SqlCon As SqlConnection, TypDok() As Integer, RodzajDokumentow As RodzajWyboruDokumentowEnum,
                                        Optional MultiWybor As Boolean = True,
                                        Optional MagazynDomyslny As Integer = -1,
                                        Optional WyborMagazynow As Boolean = True,
                                        Optional RegNameOkres As String = "DokWybrOkr",
                                        Optional FlagaWidoczna As Boolean = True,
                                        Optional KategoriaWidoczna As Boolean = True,
                                        Optional UwagiWidoczne As Boolean = True,
                                        Optional TypStatusWidoczny As Boolean = True,
                                        Optional NrOryginaluWidoczny As Boolean = False,
                                        Optional SQLWhereOptional As String = "",
                                        Optional StatusZK As Byte = 0,
                                        Optional PokazOdbiorce As Boolean = False) As List(Of StrDokResult)
        ' Entry point: builds a fresh form, initializes it, shows it modally and returns the
        ' chosen documents, or an empty list if init failed or the user cancelled.
        Dim LFrmDokList As New GT_DokList
        Dim ListWynik As New List(Of StrDokResult)
        ' LWinForm must be assigned here, before InitDokList, because InitDokList switches that
        ' form's cursor to a wait cursor.
        LFrmDokList.Icon = WinForm.Icon
        LFrmDokList.LWinForm = WinForm
        ' When InitDokList returns False the dialog is never shown and the empty ListWynik is
        ' returned.
        If LFrmDokList.InitDokList(SqlCon, TypDok, RodzajDokumentow, MultiWybor, MagazynDomyslny, WyborMagazynow, RegNameOkres, FlagaWidoczna, KategoriaWidoczna, UwagiWidoczne, TypStatusWidoczny, NrOryginaluWidoczny, SQLWhereOptional, StatusZK, PokazOdbiorce) Then
            LFrmDokList.ShowDialog()
            ' Returns the form's own list object, which stays filled after the form is disposed.
            If LFrmDokList.WynikOK Then ListWynik = LFrmDokList.ZaznaczoneDok
        End If
        ' Runs on every path, including failed init, so the form is always released before
        ' returning.
        LFrmDokList.Close() : LFrmDokList.Dispose()
        Return ListWynik
    End Function

    Private Sub GT_DokList_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        MeTopMost(Me)
    End Sub
    ' Metody Private
    Public Shared Function LoadDokHTypWybr(TypDok() As Integer, RodzajDokumentow As RodzajWyboruDokumentowEnum) As List(Of StrDokTyp)
        ' The result follows the order of TypDok, and a code repeated in TypDok adds its entries
        ' again.
        Dim LsWynik As New List(Of StrDokTyp)
        For Each LIntDokTyp As Integer In TypDok
            ' The whole fixed table is rebuilt for every requested code, because LoadDokHTypAll
            ' returns a new list on each call.
            For Each LRecord As StrDokTyp In LoadDokHTypAll()
                Select Case RodzajDokumentow
                    Case RodzajWyboruDokumentowEnum.GlownyTypDokumentu
                        ' Exit For stops after the first match, so each requested code adds at
                        ' most one entry in this mode.
                        If LRecord.DokTyp = LIntDokTyp And LRecord.DokPodTyp = 0 Then LsWynik.Add(LRecord) : Exit For
                    Case RodzajWyboruDokumentowEnum.PodtypyDokumentow
                        ' Requested codes must already be combined values, for example 15 * 65536
                        ' = 983040 for ZD.
                        If LRecord.DokTypCombo = LIntDokTyp Then LsWynik.Add(LRecord) : Exit For
                    Case RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy
                        ' No Exit For here, so every subtype of the type is added, for example six
                        ' entries for type 2.
                        If LRecord.DokTyp = LIntDokTyp Then LsWynik.Add(LRecord)
                End Select
            Next
        Next
        ' Codes with no match are dropped silently; an empty result makes InitDokList fail.
        Return LsWynik
    End Function

    Public Shared Function LoadDokHTypAll() As List(Of StrDokTyp)
        ' Every entry carries a flag group id between 4 and 13, which later indexes FlagiMnem and
        ' picks the flags shown for that type.
        Return New List(Of StrDokTyp) From {
        DokTypAdd(2, 0, "Faktura VAT sprzedaży", "FS", 4),
        DokTypAdd(2, 1, "Faktura sprzedaży detaliczna", "FSd", 4),
        DokTypAdd(2, 2, "Faktura sprzedaży zbiorcza", "FSz", 4),
        DokTypAdd(2, 3, "Faktura sprzedaży zaliczkowa", "FSzal", 4),
        DokTypAdd(2, 4, "Faktura sprzedaży zaliczkowa cząstkowa", "FSzc", 4),
        DokTypAdd(2, 5, "Faktura sprzedaży zaliczkowa końcowa", "FSzk", 4),
        DokTypAdd(62, 0, "Faktura VAT Marża", "FM", 4),
        DokTypAdd(4, 0, "Rachunek Sprzedaży", "RS", 4),
        DokTypAdd(6, 0, "Korekta faktury VAT sprzedaży", "KFS", 5),
        DokTypAdd(6, 1, "Korekta faktury VAT sprzedaży do nieistn.", "KFSn", 5),
        DokTypAdd(6, 2, "Korekta faktury VAT sprzedaży zaliczkowej", "KFSz", 5),
        DokTypAdd(67, 0, "Korekta Faktura VAT Marża", "KFM", 5),
        DokTypAdd(67, 1, "Korekta Faktura VAT Marża do nieistn.", "KFMn", 5),
        DokTypAdd(21, 0, "Paragon", "PA", 6),
        DokTypAdd(21, 1, "Paragon fiskalny", "PAf", 6),
        DokTypAdd(21, 2, "Paragon imienny", "PAi", 6),
        DokTypAdd(21, 3, "Paragon odebrany z kasy", "PAk", 6),
        DokTypAdd(14, 0, "Zwrot ze sprzedaży detalicznej", "ZW", 7),
        DokTypAdd(14, 1, "Zwrot ze sprzedaży detal. do nieistniejącego", "ZWn", 7),
        DokTypAdd(16, 0, "Zamówienie od klienta", "ZK", 8),
        DokTypAdd(16, 1, "Zamówienie od klienta zaliczkowe", "ZKzal", 8),
        DokTypAdd(15, 0, "Zamówienie do dostawcy", "ZD", 9),
        DokTypAdd(1, 0, "Faktura VAT zakupu", "FZ", 10),
        DokTypAdd(1, 1, "Faktura VAT zakupu RR", "FZr", 10),
        DokTypAdd(1, 2, "Faktura VAT zakupu zbiorcza", "FZz", 10),
        DokTypAdd(3, 0, "Rachunek Zakupu", "RZ", 10),
        DokTypAdd(5, 0, "Korekta faktury VAT zakupu", "KFZ", 11),
        DokTypAdd(5, 1, "Korekta faktury VAT zakupu do nieistn.", "KFZn", 11),
        DokTypAdd(9, 0, "Przesunięcie międzymagazynowe", "MM", 12),
        DokTypAdd(11, 0, "Wydanie zewnętrzne", "WZ", 12),
        DokTypAdd(11, 1, "Wydanie zewnętrzne automatyczne", "WZa", 12),
        DokTypAdd(11, 2, "Wydanie zewnętrzne z VAT", "WZv", 12),
        DokTypAdd(11, 3, "Wydanie zewnętrzne WZk", "WZk", 12),
        DokTypAdd(36, 0, "Zwroty z wydań magazynowych", "ZWZ", 12),
        DokTypAdd(10, 0, "Przyjęcie zewnętrzne", "PZ", 13),
        DokTypAdd(10, 1, "Przyjęcie zewnętrzne automatyczne", "PZa", 13),
        DokTypAdd(10, 2, "Przyjęcie zewnętrzne z VAT", "PZv", 13),
        DokTypAdd(10, 3, "Przyjęcie zewnętrzne PZk", "PZk", 13),
        DokTypAdd(35, 0, "Zwroty z przyjęć magazynowych", "ZPZ", 13),
        DokTypAdd(12, 0, "Przychód wewnętrzny", "PW", 13),
        DokTypAdd(13, 0, "Rozchód wewnętrzny", "RW", 12)
    }
    End Function
    Private Shared Function DokTypAdd(DokTyp As Integer, DokPodTyp As Integer, DokOpis As String, DokMnemonik As String, FlagaGrupaId As Integer) As StrDokTyp
        ' Builds one table entry and computes its DokTypCombo from type and subtype.
        Dim LnewPos As New StrDokTyp
        With LnewPos
            .IdFlagi = FlagaGrupaId
            .DokTyp = DokTyp
            .DokPodTyp = DokPodTyp
            .Opis = DokOpis
            .Mnemonik = DokMnemonik
            ' 2 * &H10000 + 3 = 131075 for FSzal; subtypes stay below 65536, so type and subtype
            ' never overlap in the packed value.
            .DokTypCombo = DokTyp * &H10000 + DokPodTyp
        End With
        Return LnewPos
    End Function

    Private Sub bt_Ok_Click(sender As Object, e As EventArgs) Handles bt_Ok.Click
        ' Cleared first, so pressing OK twice never duplicates results.
        ZaznaczoneDok.Clear()
        If DokMultiWybor Then
            ' Reads the DataTable rather than the grid, so checked rows still count even when the
            ' F8 search hides them.
            Dim RowList As DataRow() = DtDok.Select("Zaznacz=1")
            For Each Row As DataRow In RowList
                Dim WynikRow As New StrDokResult
                ' Column names are the aliases set in sqlDok; renaming an alias there breaks this
                ' copy.
                WynikRow.DokId = CInt(Row("dok_id"))
                WynikRow.DokTyp = CInt(Row("dok_Typ"))
                WynikRow.DokPodTyp = CInt(Row("dok_PodTyp"))
                WynikRow.Nr = CInt(Row("Nr"))
                WynikRow.NrPelny = CStr(Row("Dokum"))
                WynikRow.DataWyst = CDate(Row("Data"))
                If IsDBNull(Row("PlatnikId")) Then
                    WynikRow.PlatnikId = -1
                Else
                    WynikRow.PlatnikId = CInt(Row("PlatnikId"))
                End If
                If IsDBNull(Row("dok_OdbiorcaId")) Then
                    WynikRow.OdbiorcaId = -1
                Else
                    WynikRow.OdbiorcaId = CInt(Row("dok_OdbiorcaId"))
                End If
                WynikRow.MagId = CInt(Row("MagId"))
                ZaznaczoneDok.Add(WynikRow)
            Next
        Else
            ' Single mode takes only the first selected grid row; with nothing selected the list
            ' stays empty but WynikOK still becomes True.
            If dgv_dok.SelectedRows.Count > 0 AndAlso Not IsDBNull(dgv_dok.SelectedRows(0).Cells("dok_id").Value) Then
                Dim REx = dgv_dok.SelectedRows(0)
                Dim WynikRow As New StrDokResult
                WynikRow.DokId = CInt(REx.Cells("dok_id").Value)
                WynikRow.DokTyp = CInt(REx.Cells("dok_Typ").Value)
                WynikRow.DokPodTyp = CInt(REx.Cells("dok_PodTyp").Value)
                WynikRow.Nr = CInt(REx.Cells("Nr").Value)
                WynikRow.NrPelny = CStr(REx.Cells("Dokum").Value)
                WynikRow.DataWyst = CDate(REx.Cells("Data").Value)
                If IsDBNull(REx.Cells("PlatnikId").Value) Then
                    WynikRow.PlatnikId = -1
                Else
                    WynikRow.PlatnikId = CInt(REx.Cells("PlatnikId").Value)
                End If
                If IsDBNull(REx.Cells("dok_OdbiorcaId").Value) Then
                    WynikRow.OdbiorcaId = -1
                Else
                    WynikRow.OdbiorcaId = CInt(REx.Cells("dok_OdbiorcaId").Value)
                End If
                WynikRow.MagId = CInt(REx.Cells("MagId").Value)
                ZaznaczoneDok.Add(WynikRow)
            End If
        End If
        ' Marks the dialog as confirmed before closing; GTDokListInit reads this flag after
        ' ShowDialog returns.
        WynikOK = True
        Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        ' Clears any earlier result so a cancelled dialog always returns an empty list.
        ZaznaczoneDok.Clear()
        WynikOK = False
        Close()
    End Sub

    Private Sub GT_DokList_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F8 toggles the quick-search panel; opening it selects the old text so typing replaces
        ' it.
        If e.KeyCode = Keys.F8 Then
            If PanelF8.Visible Then
                bt_F8_Zamknij_Click(Nothing, Nothing)
            Else
                ' CancelButton is detached while the panel is open, so Escape reaches
                ' tx_F8_KeyDown and closes the panel instead of cancelling the whole dialog;
                ' bt_F8_Zamknij_Click reattaches it.
                PanelF8.Visible = True : tx_F8.Focus() : tx_F8.SelectAll() : CancelButton = Nothing
            End If
        End If
        ' F5 reloads the grid with the current filters.
        If e.KeyCode = Keys.F5 Then lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub

    Private Sub lk_Odswiez_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Odswiez.LinkClicked
        ' Also serves as the change callback of every picker; with PrgInit False, during init or a
        ' reload, it does nothing.
        If PrgInit Then UstawDGV()
    End Sub

    Private Sub bt_F8_Czysc_Click(sender As Object, e As EventArgs) Handles bt_F8_Czysc.Click
        ' Clears the search text and the view filter but leaves the panel open.
        tx_F8.Text = "" : DtDok.DefaultView.RowFilter = ""
    End Sub

    Private Sub tx_F8_KeyDown(sender As Object, e As KeyEventArgs) Handles tx_F8.KeyDown
        ' SuppressKeyPress keeps Enter and Escape from being handled again by the form or its
        ' buttons.
        If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : bt_F8_OK_Click(Nothing, Nothing)
        If e.KeyCode = Keys.Escape Then e.SuppressKeyPress = True : bt_F8_Zamknij_Click(Nothing, Nothing)
    End Sub

    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        ' Builds a DataView RowFilter matching the trimmed text anywhere in Symbol, Nazwa or
        ' Dokum; typing "123" keeps rows whose number or contractor contains 123.
        Dim LfilterDok As String = "Symbol Like '%" & str2sql(tx_F8.Text.Trim) & "%' OR Nazwa LIKE '%" & str2sql(tx_F8.Text.Trim) & "%' OR Dokum LIKE '%" & str2sql(tx_F8.Text.Trim) & "%'"
        ' DokumOryg is searched only when the original-number column is shown.
        If DokNrOrygWidoczne Then LfilterDok = LfilterDok & " OR DokumOryg LIKE '%" & str2sql(tx_F8.Text.Trim) & "%'"
        ' Filters only the rows already loaded; no new query is run.
        DtDok.DefaultView.RowFilter = LfilterDok
    End Sub

    Private Sub dgv_dok_DblClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseDoubleClick
        ' Header clicks (index -1) and rows with a null Dokum are ignored.
        If PrgInit Then
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                If Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Dokum").Value) Then
                    ' In multi mode a double click toggles the checkbox of the selected rows; in
                    ' single mode it confirms the dialog like OK.
                    If DokMultiWybor Then
                        WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                    Else
                        bt_Ok_Click(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgv_dok_CellClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseClick
        If DokMultiWybor AndAlso PrgInit Then
            ' Only a click in grid column index 0, the Zaznacz checkbox column that sqlDok lists
            ' first, toggles the mark; clicks elsewhere just select.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 Then '  Tylko pierwsza kolumna
                If Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Dokum").Value) Then
                    WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub dgv_dok_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv_dok.KeyDown
        If DokMultiWybor Then
            ' Space toggles marks in multi mode, and Enter confirms in single mode.
            If e.KeyCode = Keys.Space Then WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        Else
            If e.KeyCode = Keys.Enter Then bt_Ok_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        ' Stays -1 unless a current row with a non-null dok_id exists, in which case that row is
        ' selected again after the filter is cleared.
        Dim LOldDokID As Integer = -1

        If dgv_dok.CurrentCellAddress.X >= 0 Then
            If dgv_dok.CurrentCellAddress.Y >= 0 Then
                If dgv_dok.CurrentRow IsNot Nothing Then
                    If dgv_dok.SelectedRows.Count > 0 Then
                        If Not IsDBNull(dgv_dok.CurrentRow.Cells("dok_id").Value) Then
                            LOldDokID = CInt(dgv_dok.CurrentRow.Cells("dok_id").Value)
                        End If
                    End If
                End If
            End If
        End If

        ' Clearing the RowFilter brings back all loaded rows; CancelButton returns to bt_Anuluj
        ' now that Escape no longer belongs to the search box.
        DtDok.DefaultView.RowFilter = "" : PanelF8.Visible = False : dgv_dok.Focus() : CancelButton = bt_Anuluj
        ' Lets the grid redraw with the unfiltered view before it is searched for the remembered
        ' row.
        Application.DoEvents()
        If LOldDokID > 0 Then
            For Each Row As DataGridViewRow In dgv_dok.Rows
                ' The first row whose dok_id matches becomes current; the Data column is used
                ' because it is always visible.
                If Row.Cells("dok_id").Value = LOldDokID Then
                    dgv_dok.CurrentCell = Row.Cells("Data") : Application.DoEvents() : Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub lk_Zaznacz_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczDok.LinkClicked
        Dim Lsender As LinkLabel = sender
        ' Opens the mark menu just below the link label.
        CMnu_Zaznacz.Show(Lsender, 0, Lsender.Height)
    End Sub

    Private Sub ZaznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZaznaczWszystkieToolStripMenuItem.Click
        ' Marks every row that passes the current F8 filter.
        dgv_dok_UstawAll(False, True)
    End Sub

    Private Sub OdznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdznaczWszystkieToolStripMenuItem.Click
        ' Unmarks every row that passes the current F8 filter.
        dgv_dok_UstawAll(False, False)
    End Sub

    Private Sub WybierzZaznaczoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WybierzZaznaczoneToolStripMenuItem.Click
        ' Called with invert set, so it toggles the selected rows rather than forcing them on.
        dgv_dok_UstawWybrane(True, True)
    End Sub

    Private Sub dgv_dok_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        ' Komunikat becomes the cell tooltip and Typ the icon index; both start empty or zero for
        ' every cell.
        Dim Komunikat As String = ""
        Dim Typ As Integer = 0
        If e.ColumnIndex = dgv_dok.Columns("flw").Index Then
            Dim LRow As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            ' sqlDok turns a missing flag into -1, so only documents with a real flag number get
            ' an icon.
            If Not IsDBNull(LRow.Cells("flg_Numer").Value) AndAlso LRow.Cells("flg_Numer").Value > 0 Then
                ' The number is reduced Mod 100 to stay inside FlagaImage: flag number 105 uses
                ' image 5.
                e.Value = FlagaImage(dgv_dok.Rows(e.RowIndex).Cells("flg_Numer").Value Mod 100) : Komunikat = LRow.Cells("flg_Text").Value.ToString.Trim
                ' A non-empty flag comment replaces the flag text as the tooltip.
                If Not IsDBNull(LRow.Cells("flg_Komentarz").Value) AndAlso Not String.IsNullOrEmpty(CStr(LRow.Cells("flg_Komentarz").Value)) Then
                    Komunikat = LRow.Cells("flg_Komentarz").Value.ToString.Trim
                End If
            End If
            LRow.Cells(e.ColumnIndex).ToolTipText = Komunikat
        End If
        ' Shows "R" when the view column statusrez is 1; other values leave the cell empty.
        If DokStatusWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Rez").Index Then
            If Not IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("statusrez").Value) AndAlso dgv_dok.Rows(e.RowIndex).Cells("statusrez").Value = 1 Then
                e.Value = "R" : dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = "Z rezerwacją"
            End If
        End If
        ' Null or negative type and status values leave Typ at 0, so no status icon is drawn.
        If DokStatusWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Status").Index Then
            Dim LRow As DataGridViewRow = dgv_dok.Rows(e.RowIndex)
            If Not IsDBNull(LRow.Cells("dok_Typ").Value) AndAlso Not IsDBNull(LRow.Cells("dok_Status").Value) AndAlso Not IsDBNull(LRow.Cells("dok_StatusEx").Value) Then
                If LRow.Cells("dok_Typ").Value > 0 AndAlso LRow.Cells("dok_Status").Value >= 0 AndAlso LRow.Cells("dok_StatusEx").Value >= 0 Then
                    Dim Ltyp As Integer = CInt(LRow.Cells("dok_Typ").Value)
                    Dim LStatus As Integer = CInt(LRow.Cells("dok_Status").Value)
                    Dim LStatusEx As Integer = CInt(LRow.Cells("dok_StatusEx").Value)
                    ' Orders are judged by dok_StatusEx bits in a fixed priority. StatusEx 9 (8 +
                    ' 1) skips bit 4, skips the bit 16 and bit 8 cases because bit 1 is set, skips
                    ' bit 2, and ends on bit 1 as "C", Typ 6.
                    If Ltyp = 15 Or Ltyp = 16 Then               ' Zamówienia do klineta i do dostawcy
                        If LStatus = 2 Then : Typ = 2 : Komunikat = "A - dokument unieważniony"
                        Else
                            Typ = 0
                            ' Bit 4 wins over every other bit and means fully realized.
                            If (LStatusEx And &H4) = &H4 Then
                                Typ = 7 : Komunikat = "CA - zrealizowano całkowicie"
                            ElseIf (LStatusEx And &H10) = &H10 And Not (LStatusEx And &H1) = &H1 Then
                                Typ = 9 : Komunikat = "K - zrealizowane fakturą zaliczkową końcową"
                            ElseIf (LStatusEx And &H8) = &H8 And Not (LStatusEx And &H1) = &H1 Then
                                Typ = 8 : Komunikat = "Z - zrealizowane fakturą zaliczkową częściową"
                            ElseIf (LStatusEx And &H2) = &H2 Or (LStatusEx And &H3) = &H3 Then
                                Typ = 7 : Komunikat = "CA - zrealizowano całkowicie"
                            ElseIf (LStatusEx And &H1) = &H1 Then
                                Typ = 6 : Komunikat = "C - zrealizowane częściowo"
                            ElseIf LStatus = 8 Then
                                Typ = 7 : Komunikat = "CA - zrealizowano całkowicie"
                            End If
                        End If
                    Else
                        ' Other documents use dok_Status 0 to 4; status 1 keeps Typ 0 and shows no
                        ' icon.
                        Select Case LStatus
                            Case 0 : Typ = 1 : Komunikat = "C - nie wywołuje skutku magazynowego"
                            Case 1 : Typ = 0
                            Case 2 : Typ = 2 : Komunikat = "A - dokument unieważniony"
                            Case 3 : Typ = 3 : Komunikat = "O - odłożony skutek magazynowy"
                            Case 4 : Komunikat = "Z - wywołuje skutek magazynowy tylko na magazynie źródłowym" : Typ = 4
                        End Select
                    End If
                End If
            End If
            ' With Typ 0 the cell value is left alone, and the last line of this handler puts an
            ' empty bitmap there.
            If Typ <> 0 Then e.Value = dokStatusImage(Typ)
            dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = Komunikat
        End If
        ' Typ starts at 0, so base types and unlisted subtypes get icon 0; some icons are shared,
        ' for example FSz and FZz both use 2, and the PZ and WZ subtypes use 20 to 22.
        If DokStatusWidoczne AndAlso e.ColumnIndex = dgv_dok.Columns("Typ").Index Then
            Dim LRow As DataGridViewRow = dgv_dok.Rows(e.RowIndex) : Typ = 0
            If Not IsDBNull(LRow.Cells("dok_Typ").Value) AndAlso Not IsDBNull(LRow.Cells("dok_PodTyp").Value) Then
                If LRow.Cells("dok_Typ").Value > 0 AndAlso LRow.Cells("dok_PodTyp").Value >= 0 Then
                    Dim Ltyp As Integer = CInt(LRow.Cells("dok_Typ").Value)
                    Dim LPodTyp As Integer = CInt(LRow.Cells("dok_PodTyp").Value)
                    Select Case Ltyp
                        Case 2 ' Faktura sprzedazy
                            Select Case LPodTyp
                                Case 1 : Komunikat = "faktura detaliczna (FSd)" : Typ = 1
                                Case 2 : Komunikat = "faktura zbiorcza (FSz)" : Typ = 2
                                Case 3 : Komunikat = "faktura zaliczkowa (FSzal)" : Typ = 3
                                Case 4 : Komunikat = "faktura zaliczkowa częściowa (FSzc)" : Typ = 4
                                Case 5 : Komunikat = "faktura zaliczkowa końcowa (FSzk)" : Typ = 5
                            End Select
                        Case 1 ' Faktura zakupu
                            Select Case LPodTyp
                                Case 1 : Komunikat = "faktura RR (FZr)" : Typ = 6
                                Case 2 : Komunikat = "faktura zbiorcza (FZz)" : Typ = 2
                            End Select
                        Case 5
                            If LPodTyp = 1 Then
                                Komunikat = "korekta faktury Do nieistniejącego (KFZn)" : Typ = 8
                            End If
                        Case 16
                            If LPodTyp = 1 Then
                                Komunikat = "zamówienie zaliczkowe (ZKzal)" : Typ = 10
                            End If
                        ' Korekty faktur sprzedaży
                        Case 6
                            Select Case LPodTyp
                                Case 1 : Komunikat = "korekta faktury Do nieistniejącego (KFSn)" : Typ = 9
                                Case 2 : Komunikat = "korekta zaliczki (KFSzal)" : Typ = 10
                            End Select
                        ' Paragony
                        Case 21
                            Select Case LPodTyp
                                Case 1 : Komunikat = "paragon fiskalny (PAf)" : Typ = 16
                                Case 2 : Komunikat = "paragon imienny (PAi)" : Typ = 17
                                Case 3 : Komunikat = "paragon odebrany z kasy (PAk)" : Typ = 18
                            End Select
                        ' Przyjęcia zewnętrzne
                        Case 10
                            Select Case LPodTyp
                                Case 1 : Komunikat = "przyjęcie zewnętrzne automatyczne (PZa)" : Typ = 20
                                Case 2 : Komunikat = "przyjęcie zewnętrzne z VAT (PZv)" : Typ = 21
                                Case 3 : Komunikat = "przyjęcie zewnętrzne PZk" : Typ = 22
                            End Select
                        ' Wydania zewnętrzne
                        Case 11
                            Select Case LPodTyp
                                Case 1 : Komunikat = "wydanie zewnętrzne automatyczne (WZa)" : Typ = 20
                                Case 2 : Komunikat = "wydanie zewnętrzne z VAT (WZv)" : Typ = 21
                                Case 3 : Komunikat = "wydanie zewnętrzne WZk" : Typ = 22
                            End Select
                    End Select
                End If
            End If
            ' Unlike the status column, the type column always gets a bitmap, image 0 for base
            ' documents.
            e.Value = dokTypImage(Typ)
            dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = Komunikat
        End If
        ' Any image cell still empty gets a 1x1 bitmap so that nothing is drawn in it.
        If e.Value Is Nothing AndAlso TypeOf dgv_dok.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then e.Value = PustyObraz
    End Sub

    Public Function InitDokList(SqlCon As SqlConnection, TypDok() As Integer, RodzajDokumentow As RodzajWyboruDokumentowEnum,
                                Optional MultiWybor As Boolean = True,
                                Optional MagazynDomyslny As Integer = -1,
                                Optional WyborMagazynow As Boolean = True,
                                Optional RegNameOkres As String = "DokWybrOkr",
                                Optional FlagaWidoczna As Boolean = True,
                                Optional KategoriaWidoczna As Boolean = True,
                                Optional UwagiWidoczne As Boolean = True,
                                Optional TypStatusWidoczny As Boolean = True,
                                Optional NrOryginaluWidoczny As Boolean = False,
                                Optional SQLWhereOptional As String = "",
                                Optional StatusZk As Byte = 0,
                                Optional PokazOdbiorce As Boolean = False) As Boolean
        ' Every step below runs only while LwynikInit is True, so the first failure skips the
        ' remaining picker setup and ends in one error message.
        Dim LwynikInit As Boolean = True
        Dim LPoczZK As Boolean
        Dim LPoczZD As Boolean
        Dim LPoczTypInny As Boolean
        Dim LZainicjowaneFlagi As New List(Of Wybor_Opcji.StrDaneOpcjiPozycje)
        Dim LPoprzedniaFlaga As New List(Of Integer)
        Dim LidGrupyFlag As Integer
        Dim LFlagaZainicjowana As Boolean
        StanZKRezerwWidoczne = False
        StanZKZDWidoczne = False
        ' Classifies the requested codes: only 16, 1048576 and 1048577 count as ZK, and 15 and
        ' 983040 as ZD; the first other code stops the scan.
        For Each IntDokTyp As Integer In TypDok
            Select Case IntDokTyp
                Case 16, 65536 * 16, 65536 * 16 + 1 : LPoczZK = True
                Case 15, 65536 * 15 : LPoczZD = True
                Case Else : LPoczTypInny = True : Exit For
            End Select
        Next
        ' Any non-order type turns both order filters off; a mix of ZK and ZD keeps ZD only, so
        ' {16, 15} shows the status filter without reservation or advance-invoice statuses.
        If LPoczTypInny Then
            LPoczZD = False : LPoczZK = False
        Else
            If LPoczZD Then LPoczZK = False
        End If
        MySqlConn = SqlCon
        Try
            ' A failure to open is reported and makes init fail, but the controls are still
            ' created below.
            If MySqlConn.State <> ConnectionState.Open Then MySqlConn.Open()
        Catch ex As Exception
            blad("Błąd otwarcia połacznia SQL", ex, Nothing, Nothing)
            LwynikInit = False
        End Try
        ' The calling form gets a wait cursor until init ends.
        LWinForm.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        InitializeComponent()
        DokKategoriaWidoczne = KategoriaWidoczna
        DokUwagiWidoczne = UwagiWidoczne
        DokStatusWidoczne = TypStatusWidoczny
        DokNrOrygWidoczne = NrOryginaluWidoczny
        DokPokazOdbiorce = PokazOdbiorce
        DokFlagiWidoczne = FlagaWidoczna
        ' The multi-select switch drives the grid's selection mode, the mark link and the context
        ' menu together.
        dgv_dok.MultiSelect = MultiWybor : DokMultiWybor = MultiWybor
        If MultiWybor Then
            lk_ZaznaczDok.Visible = True : dgv_dok.ContextMenuStrip = CMnu_Zaznacz
        Else
            lk_ZaznaczDok.Visible = False : dgv_dok.ContextMenuStrip = Nothing
        End If
        SQLWhereOpt = SQLWhereOptional
        ' Icons are loaded before any grid load because CellFormatting indexes into these arrays.
        If LwynikInit Then LwynikInit = LoadImagesFlagaStatus()
        Select Case RodzajDokumentow
            Case RodzajWyboruDokumentowEnum.GlownyTypDokumentu : TypGlownyDok = True
            Case RodzajWyboruDokumentowEnum.PodtypyDokumentow : TypGlownyDok = False
            Case RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy : TypGlownyDok = False
        End Select
        If LwynikInit Then LsDokTypWybr = LoadDokHTypWybr(TypDok, RodzajDokumentow)
        If LwynikInit Then
            For Each DokTypWybr As StrDokTyp In LsDokTypWybr
                ' Option ids follow TypGlownyDok, so the type ids later built into SQL match
                ' either dok_Typ or the combined value. Each distinct flag group is collected once
                ' into LPoprzedniaFlaga.
                LZainicjowaneFlagi.Add(Wybor_Opcji.PozycjaOpcji(If(TypGlownyDok, DokTypWybr.DokTyp, DokTypWybr.DokTypCombo), DokTypWybr.Mnemonik & " - " & DokTypWybr.Opis, DokTypWybr.Mnemonik)) : LFlagaZainicjowana = False
                For Each LidGrupyFlag In LPoprzedniaFlaga
                    If LidGrupyFlag = DokTypWybr.IdFlagi Then LFlagaZainicjowana = True : Exit For
                Next
                If Not LFlagaZainicjowana Then LPoprzedniaFlaga.Add(DokTypWybr.IdFlagi)
            Next
        End If
        ' No matching document type means nothing can be listed, so init fails.
        If LsDokTypWybr.Count = 0 Then LwynikInit = False
        If String.IsNullOrEmpty(RegNameOkres) Then RegNameOkres = "DokWybrOkr"
        LRegNameOkres = RegNameOkres
        ' A missing registry value returns -1999999999, which falls below -1 and becomes the
        ' 30-day period.
        Dim RegIntOkres As Integer = GetRegData(LRegNameOkres)
        If RegIntOkres < -1 Then RegIntOkres = enumWyborDatyOkresy.Ostatnie30Dni
        ' Inicjalizacja wyboru Daty
        If LwynikInit Then LwynikInit = CmbM_Okres.Init(lk_Okres, enumWyborDatyOkresy.Ostatnie30Dni)
        If LwynikInit Then CmbM_Okres.DodajUruchomienieProceduryPoZmianieDaty(AddressOf lk_Odswiez_LinkClicked)
        ' Inicjalizacja wyboru magazynu
        If LwynikInit Then LwynikInit = CmbM_Mag.Init(lk_Magazyn, MySqlConn, MagazynDomyslny, True)
        If LwynikInit Then CmbM_Mag.DodajUruchomienieProceduryPoZmianieMagazynu(AddressOf lk_Odswiez_LinkClicked)
        ' Inicjalizacja wyboru typ dokument
        If LwynikInit Then LwynikInit = opc_TypDok.Init(lk_Dokument, "Wybierz Dokumenty", LZainicjowaneFlagi, True, "dowolny", False, Nothing, False)
        If LwynikInit Then LwynikInit = opc_TypDok.ZaznaczID(-1, True)
        ' The remembered selection is reset to {-1}, the same id passed to ZaznaczID, so UstawDGV
        ' compares later selections against it.
        ReDim DokTypZaznacz(0) : DokTypZaznacz(0) = -1
        If LwynikInit Then opc_TypDok.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)
        ' Uzupełnianie informacji o boxach wyboru  
        If Not WyborMagazynow Then lb_Magazyn.Enabled = False : lk_Magazyn.Enabled = False
        If Not FlagaWidoczna Then lb_Flaga.Visible = False : lk_Flaga.Visible = False
        ' Ustawinie okresu na ostatnie XX dni
        If LwynikInit Then
            ' AndAlso binds tighter than OrElse: negative values fall back to 30 days, and so do
            ' values above Ostatnie30Dni other than Ostatnie60Dni; everything else is restored as
            ' saved.
            If RegIntOkres < 0 OrElse RegIntOkres > enumWyborDatyOkresy.Ostatnie30Dni AndAlso RegIntOkres <> enumWyborDatyOkresy.Ostatnie60Dni Then
                CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie30Dni, Nothing, Nothing, True)
            Else
                CmbM_Okres.ZmienOkresWyswietlany(CType(RegIntOkres, enumWyborDatyOkresy), Nothing, Nothing, True)
            End If
        End If
        ' Wczytanie flag
        If LwynikInit Then LwynikInit = ZaladujFlagi(LPoprzedniaFlaga, -100, False)
        If LwynikInit Then LwynikInit = sql_Select(SqlCon, True, DtKat, "Select kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", "Błąd odczytu Kategorii", Nothing, 1500, Nothing)
        ' Category picker with "any" and "none"; "none" later filters on a category id of 0.
        If LwynikInit Then LwynikInit = cmbM_Kat.Init(lk_Kategoria, True, "(dowolna)", True, "(brak)", False)
        If LwynikInit Then LwynikInit = cmbM_Kat.Dodaj(DtKat, "kat_id", "kat_Nazwa", -2, "")
        If LwynikInit Then LwynikInit = cmbM_Kat.WybierzDowolny()
        If LwynikInit Then cmbM_Kat.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        If LwynikInit Then LwynikInit = cmbM_Status.Init(lk_Status, True, "(dowolny)", False, "(brak)", False)
        ' The four general realization statuses match cases 1 to 4 of the status filter in
        ' UstawDGV.
        If LwynikInit Then LwynikInit = cmbM_Status.Dodaj(New String() {"niezrealizowane", "zrealizowane częściowo", "zrealizowane całkowicie", "niezrealizowane i częściowo zrealizowane"}, 1, -2)
        If Not LPoczZD Then
            If LPoczZK Then
                ' The two advance-invoice statuses, cases 5 and 6 in UstawDGV, are only offered
                ' for ZK lists.
                If LwynikInit Then LwynikInit = cmbM_Status.Dodaj(New String() {"zrealizowane zaliczkową cząstkową", "zrealizowane zaliczkową końcową"}, 5, -2)
            End If
        End If
        If LPoczZD Or LPoczZK Then
            If LwynikInit Then
                ' A requested status between 1 and 6 is preselected; 0 or a larger value leaves
                ' "any".
                If StatusZk = 0 OrElse StatusZk < 0 OrElse StatusZk > 6 Then
                    LwynikInit = cmbM_Status.WybierzDowolny()
                Else
                    LwynikInit = cmbM_Status.WybierzOpcjeID(StatusZk)
                End If
            End If
            If LwynikInit Then cmbM_Status.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
            ' The status filter is shown and used only for order lists.
            lb_Status.Visible = True : lk_Status.Visible = True : StanZKZDWidoczne = True
        End If
        If LwynikInit Then LwynikInit = cmbM_Rezerwacja.Init(lk_Rezerwacja, True, "(dowolny)", False, "(brak)", False)
        If LwynikInit Then LwynikInit = cmbM_Rezerwacja.Dodaj(New String() {"z rezerwacją", "bez rezerwacji"}, 1, -2)
        If LwynikInit Then LwynikInit = cmbM_Rezerwacja.WybierzDowolny()
        ' Reservation filtering applies only to ZK lists without ZD; in other lists the picker is
        ' initialized but stays hidden and is not read by UstawDGV.
        If LPoczZK And Not LPoczZD Then
            If LwynikInit Then cmbM_Rezerwacja.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
            lb_Rezerwacja.Visible = True : lk_Rezerwacja.Visible = True : StanZKRezerwWidoczne = True
        End If
        If Not LwynikInit Then blad("Bład inicjalizacji komponentów filtrów. Uruchom opcję ponownie", Nothing, Nothing, Nothing)
        ' Uzupełnienie statycz. części wyboru noi
        sqlDok = "Select CAST (0 As bit) As Zaznacz, CAST (null As image) As Status, CAST (null As varchar) As Rez, CAST (null As image) As Typ, " _
            & "D.dok_id, D.dok_PlatnikId As PlatnikId, D.dok_OdbiorcaId, D.dok_DataWyst As Data, D.dok_MagId As MagId, D.dok_Typ, " & Environment.NewLine
        ' Zaznacz starts as bit 0 to back the checkbox column; Status, Typ and flw are null image
        ' placeholders and Rez a null text placeholder, all filled by CellFormatting. For dok_Typ
        ' 9 the symbol and name come from the target warehouse instead of the payer address.
        sqlDok &= "  D.dok_PodTyp, D.dok_Nr As Nr, D.dok_NrPelny As Dokum, D.dok_NrPelnyOryg As DokumOryg, Case When D.dok_Typ=9 Then MM.mag_Symbol Else A.adrh_Symbol End As Symbol, " _
            & "CASE WHEN D.dok_Typ=9 THEN MM.mag_Nazwa ELSE A.adrh_nazwa END As Nazwa, " & Environment.NewLine
        ' The recipient name and NIP are not taken for type 9.
        sqlDok &= " CASE WHEN D.dok_Typ=9 THEN NULL ELSE AO.adrh_nazwa END As Odbiorca, " & Environment.NewLine
        ' Values are turned from currency into base amounts: 400 net at rate 4 with 1 unit gives
        ' 100.00.
        sqlDok &= "  CASE WHEN D.dok_Typ=9 THEN NULL ELSE A.adrh_NIP END As NIP, " _
            & "ROUND (D.dok_WartNetto/D.dok_WalutaKurs*D.dok_WalutaLiczbaJednostek,2) As WartN, " _
            & "ROUND (D.dok_WartBrutto/D.dok_WalutaKurs*D.dok_WalutaLiczbaJednostek,2) As WartB, " & Environment.NewLine
        ' ISNULL gives -1 as the flag number for documents without a flag, which CellFormatting
        ' treats as no icon.
        sqlDok &= "  D.dok_Waluta As Waluta, K.kat_Nazwa, D.dok_Uwagi, CAST (null As image) As flw, ISNULL (flg_Numer,-1) As flg_Numer , ISNULL (flg_Text,'') as flg_Text, ISNULL (flw_Komentarz,'') as flg_Komentarz, " & Environment.NewLine
        sqlDok &= "  D.dok_Status, D.dok_StatusEx, D.dok_KatId, GR.statusrez " & Environment.NewLine
        ' LEFT JOINs keep documents without an address, flag, category or view row.
        sqlDok &= "FROM dbo.dok__Dokument D LEFT JOIN dbo.adr_Historia A ON (D.dok_PlatnikAdreshId=A.adrh_id AND D.dok_Typ<>9) " & Environment.NewLine
        sqlDok &= "LEFT JOIN dbo.adr_Historia AO ON (D.dok_OdbiorcaAdreshId=AO.adrh_id AND D.dok_Typ<>9) " & Environment.NewLine
        ' Only flag values from the groups collected at init are joined; reloading flags in
        ' UstawDGV does not rebuild sqlDok.
        sqlDok &= "LEFT JOIN fl_Wartosc FW ON (D.dok_Id=FW.flw_IdObiektu AND FW.flw_IdGrupyFlag IN (" & sqlIdGrupyFlag & ")) LEFT JOIN fl__Flagi F ON FW.flw_IdFlagi=F.flg_Id " & Environment.NewLine
        sqlDok &= "LEFT JOIN dbo.sl_Magazyn MM ON (MM.mag_Id=D.dok_OdbiorcaId AND D.dok_Typ=9) " & Environment.NewLine
        sqlDok &= "LEFT JOIN dbo.sl_Kategoria K ON K.kat_Id=D.dok_KatId  " & Environment.NewLine
        sqlDok &= "LEFT JOIN dbo.vwDok4ZamGrid GR ON D.dok_Id=GR.dok_Id " & Environment.NewLine
        ' Newest documents first, then by warehouse, type and descending number.
        sqlDokOrder = "ORDER BY D.dok_DataWyst DESC,D.dok_MagId,D.dok_Typ,D.dok_Nr DESC"
        ' Refreshes are allowed only after a fully successful init.
        PrgInit = LwynikInit
        If LwynikInit Then
            ' First load of the grid with the initial filters.
            lk_Odswiez_LinkClicked(Nothing, Nothing)
        End If
        ' Restores the calling form's cursor on every path, success or failure.
        LWinForm.Cursor = Cursors.Default
        Application.DoEvents()
        Return LwynikInit
    End Function

    ''' <summary>
    ''' Fills cmbM_Flaga with the flags of the given groups and selects either the previous flag or
    ''' "any"; BezInit skips re-initializing the combo when UstawDGV has already cleared it.
    ''' </summary>
    Private Function ZaladujFlagi(LsGrupaFlag As List(Of Integer), Optional PoprzedniaFlaga As Integer = -100, Optional BezInit As Boolean = False) As Boolean
        Dim LWynikLoadFlagi As Boolean = True
        ' With BezInit False the combo is initialized here; its result is overwritten below when
        ' there are groups to query.
        If Not BezInit Then LWynikLoadFlagi = cmbM_Flaga.Init(lk_Flaga, True, "(dowolna)", True, "(brak)", False)
        Try
            ' Budowanie SQL
            sqlIdGrupyFlag = ""
            ' Produces "4, 8" for groups 4 and 8; this text goes straight into the IN list of the
            ' query.
            For Each LIdGrupu As Integer In LsGrupaFlag
                sqlIdGrupyFlag += IIf(String.IsNullOrEmpty(sqlIdGrupyFlag), "", ", ") & LIdGrupu.ToString
            Next
            ' Koniec Budowania SQL
            If Not String.IsNullOrEmpty(sqlIdGrupyFlag) Then
                ' With an empty group list no query runs.
                LWynikLoadFlagi = sql_Select(MySqlConn, True, DtFlagi, "SELECT flg_id, flg_IdGrupy, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy IN (" & sqlIdGrupyFlag & ") ORDER BY flg_IdGrupy, flg_Text", "Błąd odczytu flag", Nothing, 1500, Nothing)
                If LWynikLoadFlagi AndAlso LsGrupaFlag.Count > 0 Then
                    ' Each flag text gets its group mnemonic, for example "(FS) ", so flags from
                    ' different groups can be told apart in one list.
                    For Each DtFlgRow As DataRow In DtFlagi.Rows : DtFlgRow("flg_Text") = "(" & FlagiMnem(DtFlgRow("flg_IdGrupy")) & ") " & DtFlgRow("flg_Text") : Next
                End If
            End If
            If LWynikLoadFlagi Then
                For Each DtFlgRow As DataRow In DtFlagi.Rows
                    ' Adding stops at the first failure; each entry shows the flag icon reduced
                    ' Mod 100.
                    If LWynikLoadFlagi Then LWynikLoadFlagi = cmbM_Flaga.Dodaj(DtFlgRow("flg_Text"), DtFlgRow("flg_id"), False, FlagaImage(DtFlgRow("flg_Numer") Mod 100), "")
                Next
            End If
            If LWynikLoadFlagi Then
                ' -2 or less means no previous choice; otherwise the old flag id is reselected,
                ' and "any" is used if it is no longer in the list.
                If PoprzedniaFlaga > -2 Then
                    LWynikLoadFlagi = cmbM_Flaga.WybierzOpcjeID(PoprzedniaFlaga)
                    If Not LWynikLoadFlagi Then LWynikLoadFlagi = cmbM_Flaga.WybierzDowolny()
                ElseIf LWynikLoadFlagi Then
                    LWynikLoadFlagi = cmbM_Flaga.WybierzDowolny()
                End If
            End If
            ' The refresh callback is attached only at the end, so filling and selecting above
            ' never trigger a reload.
            If LWynikLoadFlagi Then cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        Catch ex As Exception
            blad("Błąd ładowania flag", ex, Nothing, Nothing)
            LWynikLoadFlagi = False
        End Try
        Return LWynikLoadFlagi
    End Function

    Private Sub fm_GTDokList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ustawienie Rozmiaru i połoenia okna
        Dim SWS As Rectangle = Screen.GetWorkingArea(Location)
        Dim MinX As Integer = CInt(Int(SWS.Width * 0.8))
        Dim MinY As Integer = CInt(Int(SWS.Height * 0.8))
        Size = New Size(If(Size.Width < MinX, MinX, Size.Width), If(Size.Height < MinY, MinY, Size.Height))
        Location = New Point(CInt(Int((SWS.Width - Size.Width) / 2)), CInt(Int((SWS.Height - Size.Height) / 2)))
    End Sub

    Private Sub OdwrocZaznacznieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdwrocZaznacznieToolStripMenuItem.Click
        ' With invert set the second argument is ignored and each filtered row is flipped.
        dgv_dok_UstawAll(True, True)
    End Sub

    ''' <summary>
    ''' Changes the Zaznacz values in DtDok directly and then repaints column 0 of every grid row.
    ''' </summary>
    Private Sub dgv_dok_UstawAll(Odwroc As Boolean, Wartosc As Boolean)
        Dim WartoscMod As Boolean
        ' Selecting with the view's RowFilter limits the change to rows the F8 search shows; an
        ' empty filter selects all rows.
        For Each LRow As DataRow In DtDok.Select(DtDok.DefaultView.RowFilter)
            If Odwroc Then
                ' A null mark counts as unchecked, so inverting it sets it.
                If IsDBNull(LRow("Zaznacz")) Then WartoscMod = False Else WartoscMod = LRow("Zaznacz")
                WartoscMod = Not WartoscMod
            Else
                WartoscMod = Wartosc
            End If
            LRow("Zaznacz") = WartoscMod
        Next
        ' The grid is told to re-read column 0, the checkbox column, for every row so the new
        ' values appear.
        For Rw As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, Rw)
        Next
    End Sub

    ''' <summary>
    ''' Works on grid rows rather than DataTable rows, so only the highlighted rows change.
    ''' </summary>
    Private Sub dgv_dok_UstawWybrane(Odwroc As Boolean, Wartosc As Boolean)
        Dim WartoscMod As Boolean
        For Each LRow As DataGridViewRow In dgv_dok.SelectedRows
            ' Rows with a null dok_id are skipped.
            If LRow.Selected AndAlso Not IsDBNull(LRow.Cells("dok_id").Value) Then
                If Odwroc Then
                    If IsDBNull(LRow.Cells("Zaznacz").Value) Then WartoscMod = False Else WartoscMod = LRow.Cells("Zaznacz").Value
                    WartoscMod = Not WartoscMod
                Else
                    WartoscMod = Wartosc
                End If
                LRow.Cells("Zaznacz").Value = WartoscMod
            End If
        Next
        ' Same repaint of the checkbox column as in dgv_dok_UstawAll.
        For Rw As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, Rw)
        Next
    End Sub

    ''' <summary>
    ''' Reads an integer setting for this application; -1999999999 comes back when the value is
    ''' missing, which callers treat as unset.
    ''' </summary>
    Friend Shared Function GetRegData(RegName As String) As Integer
        Dim RdR As New RegistryConfiguration("KompletacjaMELRATRA", False)
        Return RdR.ReadRegConfigKey(RegName, -1999999999)
    End Function

    ''' <summary>
    ''' Writes the setting and always reports True.
    ''' </summary>
    Friend Shared Function SetRegData(RegName As String, Value As Integer) As Boolean
        Dim RdR As New RegistryConfiguration("KompletacjaMELRATRA", False)
        RdR.WriteRegConfigKey(RegName, Value)
        Return True
    End Function

    Private Sub GT_DokList_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Saves only the kind of period, not its dates; no choice is stored as -1, which the next
        ' init maps to 30 days.
        Dim LOkres As Integer = If(CmbM_Okres.WybranyRodzajOkresu = enumWyborDatyOkresy.BrakWyboru, -1, CInt(CmbM_Okres.WybranyRodzajOkresu))
        ' Free-choice periods are saved as the 30-day period because their own dates are not kept.
        If LOkres = enumWyborDatyOkresy.DowolnyOkres Or LOkres = enumWyborDatyOkresy.DowolnyRok Or LOkres = enumWyborDatyOkresy.DowolnyMiesiac Then LOkres = enumWyborDatyOkresy.Ostatnie30Dni
        SetRegData(LRegNameOkres, LOkres)
    End Sub

    ''' <summary>
    ''' Cuts the flag, type and status icon strips into single bitmaps. A missing strip is reported
    ''' but still returns True; only an exception returns False.
    ''' </summary>
    Friend Function LoadImagesFlagaStatus() As Boolean
        Dim Lwynik As Boolean = True
        Try
            Dim TmpBitmap As Bitmap
            ' Missing button images just leave the buttons without an icon.
            TmpBitmap = BitmapFromResource("Check_16x16.png")
            If TmpBitmap IsNot Nothing Then bt_Ok.Image = TmpBitmap

            TmpBitmap = BitmapFromResource("Delete_16x16.png")
            If TmpBitmap IsNot Nothing Then bt_Anuluj.Image = TmpBitmap

            TmpBitmap = BitmapFromResource("flagi.bmp")
            If TmpBitmap IsNot Nothing Then
                Dim i As Integer
                ' Magenta becomes transparent before cutting, so every tile keeps transparent
                ' edges.
                TmpBitmap.MakeTransparent(Color.Magenta)
                ' Flag slot 0 is a plain white 20x15 tile, used when flg_Numer Mod 100 is 0.
                FlagaImage(0) = New Bitmap(20, 15)
                With Graphics.FromImage(FlagaImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 20, 15)
                    .Dispose()
                End With
                ' Tile i is cut from x = i * 20 in the strip, so slot 3 takes pixels 60 to 79.
                For i = 1 To 100
                    FlagaImage(i) = New Bitmap(20, 15)
                    With Graphics.FromImage(FlagaImage(i))
                        Dim IMGRect As Rectangle = New Rectangle(i * 20, 0, 20, 15)
                        .DrawImage(TmpBitmap, 0, 0, IMGRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków flagi.bmp", Nothing, Nothing, Nothing)
            End If

            TmpBitmap = BitmapFromResource("melratra_dokTyp.bmp")
            If TmpBitmap IsNot Nothing Then
                Dim i As Integer
                TmpBitmap.MakeTransparent(Color.Magenta)
                dokTypImage(0) = New Bitmap(15, 15)
                With Graphics.FromImage(dokTypImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                ' Type tiles are 15 pixels wide: slot i starts at x = i * 15 for i from 0 to 24.
                For i = 0 To 24
                    dokTypImage(i) = New Bitmap(15, 15)
                    With Graphics.FromImage(dokTypImage(i))
                        Dim IMGRect As Rectangle = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(TmpBitmap, 0, 0, IMGRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków melratra_dokTyp.bmp", Nothing, Nothing, Nothing)
            End If

            TmpBitmap = BitmapFromResource("melratra_dokStatus.bmp")
            If TmpBitmap IsNot Nothing Then
                Dim i As Integer
                TmpBitmap.MakeTransparent(Color.Magenta)
                dokStatusImage(0) = New Bitmap(15, 15)
                With Graphics.FromImage(dokStatusImage(0))
                    .FillRectangle(New SolidBrush(Color.White), 0, 0, 15, 15)
                    .Dispose()
                End With
                ' Status tiles 0 to 10 are cut the same way as type tiles.
                For i = 0 To 10
                    dokStatusImage(i) = New Bitmap(15, 15)
                    With Graphics.FromImage(dokStatusImage(i))
                        Dim IMGRect As Rectangle = New Rectangle(i * 15, 0, 15, 15)
                        .DrawImage(TmpBitmap, 0, 0, IMGRect, GraphicsUnit.Pixel)
                        .Dispose()
                    End With
                Next
            Else
                blad("Błąd ładowania obrazków melratra_dokStatus.bmp", Nothing, Nothing, Nothing)
            End If

        Catch ex As Exception
            blad("Błąd ładowania obrazków statusów/flag", ex, Nothing, Nothing)
            Lwynik = False
        End Try
        Return Lwynik
    End Function

    ''' <summary>
    ''' Loads an embedded resource as a bitmap, returning Nothing when the resource is missing or
    ''' cannot be read.
    ''' </summary>
    Private Function BitmapFromResource(nazwa As String) As Bitmap
        Dim streamResource As Stream
        Dim obrazek As Bitmap = Nothing
        ' Resource names are prefixed with the assembly name, so "flagi.bmp" is looked up as the
        ' assembly name followed by ".flagi.bmp".
        nazwa = Reflection.Assembly.GetExecutingAssembly.GetName.Name & "." & nazwa
        Try
            streamResource = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(nazwa)
            If streamResource IsNot Nothing Then obrazek = CType(System.Drawing.Image.FromStream(streamResource), Bitmap)
        Catch ex As Exception
            obrazek = Nothing
        End Try
        Return obrazek
    End Function

    ''' <summary>
    ''' Rebuilds the WHERE clause from the pickers, reloads DtDok, configures every column and
    ''' reselects the previously current document. It reloads the flag list first if the chosen
    ''' document types changed.
    ''' </summary>
    Private Sub UstawDGV()
        Dim DokTypWybr As StrDokTyp
        Dim Listr As String = ""
        Dim DOK_ID As Integer = -1
        Dim Lfiltr As String = ""
        Dim FlagiZaladowane As Boolean = False
        Dim LBezZmianyTypu As Boolean
        Dim IdFlagiSelected As Integer
        Dim LsGrupaFlag As New List(Of Integer)
        If PrgInit Then
            ' Remembers the chosen flag so it can be reselected after the flag list is rebuilt.
            IdFlagiSelected = cmbM_Flaga.WybraneId
            ' Sprawdz czy wybory dokumentow sie zmienily
            If DokTypZaznacz.Length <> opc_TypDok.ZaznaczoneID.Length Then
                FlagiZaladowane = True
            Else
                For Each LTypDok As Integer In opc_TypDok.ZaznaczoneID
                    LBezZmianyTypu = False
                    For Each OldZaznCMB As Integer In DokTypZaznacz
                        If LTypDok = OldZaznCMB Then LBezZmianyTypu = True
                    Next
                    If Not LBezZmianyTypu Then FlagiZaladowane = True : Exit For
                Next
            End If
            ' Ladowanie flag jesli sie zmienily
            If FlagiZaladowane Then
                ' The callback is detached before clearing, so emptying and refilling the combo
                ' does not start a nested reload.
                cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(Nothing) : cmbM_Flaga.Czysc() : Application.DoEvents()
                ' With "any" checked every offered type counts, otherwise only the checked ones.
                For Each LTypDok As Integer In If(opc_TypDok.IsDowolneChecked, opc_TypDok.WszystkieID, opc_TypDok.ZaznaczoneID)
                    LBezZmianyTypu = False
                    For Each DokTypWybr In LsDokTypWybr
                        ' Matches plain or combined ids; after Exit For DokTypWybr still holds the
                        ' matched entry, whose flag group is then used.
                        If DokTypWybr.DokTyp = LTypDok Or DokTypWybr.DokTypCombo = LTypDok Then LBezZmianyTypu = True : Exit For
                    Next
                    If LBezZmianyTypu Then
                        LBezZmianyTypu = False
                        ' Each group is added once; types 2 and 6 give groups 4 and 5.
                        For Each LidGrupyFlag As Integer In LsGrupaFlag
                            If LidGrupyFlag = DokTypWybr.IdFlagi Then LBezZmianyTypu = True : Exit For
                        Next
                        If Not LBezZmianyTypu Then LsGrupaFlag.Add(DokTypWybr.IdFlagi)
                    End If
                Next
                ' BezInit True because the combo was just cleared; the previous flag is reselected
                ' if the new groups still contain it.
                ZaladujFlagi(LsGrupaFlag, IdFlagiSelected, True)
            End If
            ' Koniec Ladowanie flag jes sie zmienily
            DokTypZaznacz = opc_TypDok.ZaznaczoneID
            ' "Any" sends all offered ids to SQL, so it never widens the list beyond the requested
            ' types.
            If opc_TypDok.IsDowolneChecked Then
                Listr = opc_TypDok.WszystkieIdSQLStr
            Else
                Listr = opc_TypDok.ZaznaczoneIdSQLStr
            End If
            ' The date range always comes from the period picker, with both ends included by
            ' BETWEEN.
            Lfiltr = "WHERE D.dok_DataWyst BETWEEN " & dt2str(CmbM_Okres.DataOd, Daty2StrEnum.Dt2StrSQLCast) & " AND " & dt2str(CmbM_Okres.DataDo, Daty2StrEnum.Dt2StrSQLCast)
            ' Plain types compare with dok_Typ; combined ids are compared with dbo.fnMAKE_DOKPARAM
            ' of type and subtype.
            If TypGlownyDok Then
                Lfiltr += " AND D.dok_Typ IN (" & Listr & ")"
            Else
                Lfiltr += " AND dbo.fnMAKE_DOKPARAM(D.dok_Typ, D.dok_Podtyp) IN (" & Listr & ")"
            End If
            ' A document with no warehouse counts as warehouse 0.
            If Not CmbM_Mag.MagazynDowolny Then Lfiltr += " AND ISNULL (D.dok_MagId,0)=" & CmbM_Mag.MagazynId.ToString
            ' Filters on flag number, not id: "none" becomes 0 and catches unflagged documents,
            ' otherwise the chosen flg_id is looked up in DtFlagi to get its flg_Numer.
            If Not cmbM_Flaga.WybranaOpcjaDowolny Then
                Lfiltr += " AND ISNULL (flg_Numer,0)="
                If cmbM_Flaga.WybranaOpcjaBrak Then
                    Lfiltr += "0"
                Else
                    For Each DtFlgRow As DataRow In DtFlagi.Rows
                        If DtFlgRow("flg_id") = cmbM_Flaga.WybraneId Then Lfiltr += DtFlgRow("flg_Numer").ToString : Exit For
                    Next
                End If
            End If
            ' "None" becomes 0, which matches documents with a null category.
            If Not cmbM_Kat.WybranaOpcjaDowolny Then Lfiltr += " AND ISNULL (D.dok_KatId,0)=" & If(cmbM_Kat.WybranaOpcjaBrak, 0, cmbM_Kat.WybraneId).ToString
            ' Every case excludes cancelled documents (status 2). StatusEx 5 has bit 4 set and so
            ' passes case 3, fully realized; StatusEx 1 passes case 2, partly realized.
            If StanZKZDWidoczne AndAlso Not cmbM_Status.WybranaOpcjaDowolny Then
                Select Case cmbM_Status.WybraneId
                    Case 1
                        Lfiltr &= " AND (D.dok_Status <> 2) AND (D.dok_Status <> 8) AND (D.dok_StatusEx = 0) "
                    Case 2
                        Lfiltr &= " AND (D.dok_Status <> 2) AND (D.dok_StatusEx & 1)>0 AND (D.dok_StatusEx & 6)=0 "
                    Case 3
                        Lfiltr &= " AND (D.dok_Status <> 2) AND ((D.dok_StatusEx & 6)>0 OR ((D.dok_StatusEx = 0) AND (D.dok_Status = 8))) "
                    Case 4
                        Lfiltr &= " AND (D.dok_Status <> 2) AND (((D.dok_Status <> 8) AND (D.dok_StatusEx = 0)) OR ((D.dok_StatusEx & 1)>0 AND (D.dok_StatusEx & 6)=0)) "
                    Case 5
                        Lfiltr &= " AND (D.dok_Status <> 2) AND (D.dok_StatusEx & 8)>0 AND (D.dok_StatusEx & 16)=0 "
                    Case 6
                        Lfiltr &= " AND (D.dok_Status <> 2) AND (D.dok_StatusEx & 16)>0 "
                End Select
            End If
            ' Keeps customer orders whose reservation flag in dbo.vwDok4ZamGrid is 1 (case 1) or 0
            ' (case 2).
            If StanZKRezerwWidoczne AndAlso Not cmbM_Rezerwacja.WybranaOpcjaDowolny Then
                Select Case cmbM_Rezerwacja.WybraneId
                    Case 1 : Lfiltr &= " AND ISNULL (D.dok_id,0) IN (SELECT dok_Id FROM dbo.vwDok4ZamGrid VG WHERE VG.dok_Typ=16 AND VG.statusrez = 1) "
                    Case 2 : Lfiltr &= " AND ISNULL (D.dok_id,0) IN (SELECT dok_Id FROM dbo.vwDok4ZamGrid VG WHERE VG.dok_Typ=16 AND VG.statusrez = 0) "
                End Select
            End If
            ' The caller's condition is added last and joined with AND to the rest.
            If Not String.IsNullOrEmpty(SQLWhereOpt.Trim) Then Lfiltr = Lfiltr & " AND " & SQLWhereOpt
            ' Blocks refreshes and grid handlers while the table and columns are rebuilt; if the
            ' query fails it stays False.
            PrgInit = False
            ' Remembers the current document so the same row can be made current again after the
            ' reload.
            If dgv_dok.CurrentCellAddress.X >= 0 Then
                If dgv_dok.CurrentCellAddress.Y >= 0 Then
                    If dgv_dok.CurrentRow IsNot Nothing Then
                        If dgv_dok.SelectedRows.Count > 0 Then
                            If Not IsDBNull(dgv_dok.CurrentRow.Cells("dok_id").Value) Then
                                DOK_ID = CInt(dgv_dok.CurrentRow.Cells("dok_id").Value)
                            End If
                        End If
                    End If
                End If
            End If
            dgv_dok.DataSource = Nothing
            ' Mono zostawia po odwiązaniu dodane niżej kolumny obrazków; bez nich kolejne wczytanie ma kolumny jak pierwsze.
            dgv_dok.Columns.Clear()
            ' Rows and columns are removed so the next query defines the table's structure from
            ' scratch.
            DtDok.Clear() : DtDok.Rows.Clear() : DtDok.Columns.Clear()
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            ' The full query is the fixed select, the new WHERE clause and the ordering, joined by
            ' line breaks.
            If sql_Select(MySqlConn, True, DtDok, sqlDok & Environment.NewLine & Lfiltr & Environment.NewLine & sqlDokOrder, "Błąd przygotowania tabeli dokumentów", Nothing, 1500, Nothing) Then
                ' Mono odtwarza kolumny siatki przy tworzeniu jej uchwytu, więc uchwyt powstaje przed ich ustawieniem.
                If Not dgv_dok.IsHandleCreated Then dgv_dok.Handle.ToString()
                dgv_dok.DataSource = DtDok
                ' Counts all loaded rows, not only the ones the F8 search shows.
                lb_IloscDok.Text = "Ilość dokumentów: " & DtDok.Rows.Count.ToString("### ### ### ### ##0")
                For Each Colm As DataColumn In DtDok.Columns
                    ' Mono nie tworzy kolumn dla Byte() (image): dodaje się je jako niezwiązane kolumny
                    ' obrazków, które CellFormatting wypełnia.
                    If dgv_dok.Columns(Colm.ColumnName) Is Nothing Then dgv_dok.Columns.Add(New DataGridViewImageColumn With {.Name = Colm.ColumnName})
                    ' Every column starts hidden and read-only; only those set up below become
                    ' visible, so new query columns stay hidden.
                    dgv_dok.Columns(Colm.ColumnName).Visible = False : dgv_dok.Columns(Colm.ColumnName).ReadOnly = True
                Next
                dgv_dok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                ' The checkbox column shows only in multi mode and is the only editable column.
                dgv_dok.Columns("Zaznacz").Visible = DokMultiWybor : dgv_dok.Columns("Zaznacz").HeaderText = "Wybierz" : dgv_dok.Columns("Zaznacz").DisplayIndex = 0
                dgv_dok.Columns("Zaznacz").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Zaznacz").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("Zaznacz").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Zaznacz").Width = 60
                dgv_dok.Columns("Zaznacz").ReadOnly = False
                ' The status and type icon columns share the DokStatusWidoczne switch, while Rez
                ' follows the reservation switch.
                dgv_dok.Columns("Status").Visible = DokStatusWidoczne : dgv_dok.Columns("Status").HeaderText = "S"
                dgv_dok.Columns("Status").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Status").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter : dgv_dok.Columns("Status").DefaultCellStyle.NullValue = Nothing : dgv_dok.Columns("Status").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Status").DisplayIndex = 1 : dgv_dok.Columns("Status").Width = 30
                dgv_dok.Columns("Rez").Visible = StanZKRezerwWidoczne : dgv_dok.Columns("Rez").HeaderText = "R"
                dgv_dok.Columns("Rez").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Rez").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter : dgv_dok.Columns("Rez").DefaultCellStyle.NullValue = Nothing : dgv_dok.Columns("Rez").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Rez").DisplayIndex = 2 : dgv_dok.Columns("Rez").Width = 30
                dgv_dok.Columns("Typ").Visible = DokStatusWidoczne : dgv_dok.Columns("Typ").HeaderText = "Typ"
                dgv_dok.Columns("Typ").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Typ").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter : dgv_dok.Columns("Typ").DefaultCellStyle.NullValue = Nothing : dgv_dok.Columns("Typ").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Typ").DisplayIndex = 3 : dgv_dok.Columns("Typ").Width = 30
                ' Data stays visible at all times, which is why it is used when making a
                ' remembered row current.
                dgv_dok.Columns("Data").Visible = True : dgv_dok.Columns("Data").HeaderText = "Data" : dgv_dok.Columns("Data").DisplayIndex = 4                  ' Data
                dgv_dok.Columns("Data").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Data").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter : dgv_dok.Columns("Data").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Data").Width = 75
                dgv_dok.Columns("Dokum").Visible = True : dgv_dok.Columns("Dokum").HeaderText = "Dokumument" : dgv_dok.Columns("Dokum").FillWeight = 80 : dgv_dok.Columns("Dokum").DisplayIndex = 5
                dgv_dok.Columns("DokumOryg").Visible = DokNrOrygWidoczne : dgv_dok.Columns("DokumOryg").HeaderText = "Nr Oryg." : dgv_dok.Columns("DokumOryg").FillWeight = 80 : dgv_dok.Columns("DokumOryg").DisplayIndex = 6
                dgv_dok.Columns("Symbol").Visible = True : dgv_dok.Columns("Symbol").HeaderText = "Symbol" : dgv_dok.Columns("Symbol").FillWeight = 80 : dgv_dok.Columns("Symbol").DisplayIndex = 7
                ' When the recipient column is shown, Nazwa is relabelled to say it holds the
                ' payer.
                dgv_dok.Columns("Nazwa").Visible = True : dgv_dok.Columns("Nazwa").HeaderText = If(DokPokazOdbiorce, "Nazwa/Płatnik", "Nazwa") : dgv_dok.Columns("Nazwa").FillWeight = 150 : dgv_dok.Columns("Nazwa").DisplayIndex = 8
                dgv_dok.Columns("Odbiorca").Visible = DokPokazOdbiorce : dgv_dok.Columns("Odbiorca").HeaderText = "Odbiorca" : dgv_dok.Columns("Odbiorca").FillWeight = 150 : dgv_dok.Columns("Odbiorca").DisplayIndex = 9
                dgv_dok.Columns("WartN").Visible = True : dgv_dok.Columns("WartN").HeaderText = "Wart. Netto" : dgv_dok.Columns("WartN").DisplayIndex = 10
                dgv_dok.Columns("WartN").DefaultCellStyle.Format = "###,###,###,##0.00" : dgv_dok.Columns("WartN").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgv_dok.Columns("WartN").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("WartN").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("WartN").Width = 100
                dgv_dok.Columns("WartB").Visible = True : dgv_dok.Columns("WartB").HeaderText = "Wart. Brutto" : dgv_dok.Columns("WartB").DisplayIndex = 11
                dgv_dok.Columns("WartB").DefaultCellStyle.Format = "###,###,###,##0.00" : dgv_dok.Columns("WartB").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                dgv_dok.Columns("WartB").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("WartB").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("WartB").Width = 100
                dgv_dok.Columns("Waluta").DisplayIndex = 12 : dgv_dok.Columns("Waluta").Visible = True : dgv_dok.Columns("Waluta").HeaderText = "Waluta" ' Waluta
                dgv_dok.Columns("Waluta").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("Waluta").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("Waluta").Width = 45 : dgv_dok.Columns("Waluta").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                dgv_dok.Columns("kat_Nazwa").Visible = DokKategoriaWidoczne : dgv_dok.Columns("kat_Nazwa").HeaderText = "Kategoria" : dgv_dok.Columns("kat_Nazwa").FillWeight = 60 : dgv_dok.Columns("kat_Nazwa").DisplayIndex = 13
                dgv_dok.Columns("dok_Uwagi").Visible = DokUwagiWidoczne : dgv_dok.Columns("dok_Uwagi").HeaderText = "Uwagi" : dgv_dok.Columns("dok_Uwagi").FillWeight = 70 : dgv_dok.Columns("dok_Uwagi").DisplayIndex = 14
                dgv_dok.Columns("flw").Visible = DokFlagiWidoczne : dgv_dok.Columns("flw").HeaderText = "FW"                                 ' Flagi
                dgv_dok.Columns("flw").AutoSizeMode = DataGridViewAutoSizeColumnMode.None : dgv_dok.Columns("flw").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter : dgv_dok.Columns("flw").DefaultCellStyle.NullValue = Nothing : dgv_dok.Columns("flw").Resizable = DataGridViewTriState.NotSet : dgv_dok.Columns("flw").DisplayIndex = 15 : dgv_dok.Columns("flw").Width = 30
                ' Mono przelicza szerokości kolumn Fill dopiero przy układzie siatki.
                dgv_dok.PerformLayout()
                ' Handlers and refreshes are allowed again only after a successful load.
                PrgInit = True
                ' If the search panel is open, its text is applied again to the freshly loaded
                ' rows.
                If PanelF8.Visible Then bt_F8_OK_Click(Nothing, Nothing)
                ' Ids of 0 or below are not looked up; the first row with the remembered dok_id
                ' becomes current.
                If DOK_ID > 0 Then
                    For Each RW As DataGridViewRow In dgv_dok.Rows
                        If RW.Cells("dok_id").Value = DOK_ID Then dgv_dok.CurrentCell = RW.Cells("Data") : Exit For
                    Next
                End If
                ' Gives the grid focus so keyboard handling (Space, Enter) works straight away.
                dgv_dok.Focus()
            End If
            ' The wait cursor is reset whether or not the query succeeded.
            Cursor = Cursors.Default
            Application.DoEvents()
        End If
    End Sub


End Class
