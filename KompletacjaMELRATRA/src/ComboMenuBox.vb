Option Explicit On
''' <summary>
''' Wybór jednej opcji z menu rozwijanego pod LinkLabel (jak GT_WyborMagazynu). Opcja "dowolny"
''' ma id 0, opcja "brak" id -1; WybraneId poniżej 1 oznacza, że nie wybrano pozycji rzeczywistej.
''' </summary>
Public Class ComboMenuBox
    ''' <summary>
    ''' The LinkLabel passed to Init. MenuCheck writes the current choice into its Text, so Init
    ''' must run before anything is selected.
    ''' </summary>
    Dim Llnk As LinkLabel = Nothing
    Dim LMnu As New ContextMenuStrip
    Dim MnuDowolny As ToolStripMenuItem = Nothing
    Dim MnuBrak As ToolStripMenuItem = Nothing
    ''' <summary>
    ''' The one menu item that is checked now, or Nothing. MenuCheck unchecks it before checking
    ''' another, so at most one item is ever checked.
    ''' </summary>
    Dim LWybrany As ToolStripMenuItem = Nothing
    ''' <summary>
    ''' MenuCheck calls this after every selection, with Me as sender and Nothing as arguments. It
    ''' also fires when code makes the choice, through Dodaj with Wybierz, WybierzOpcjeID,
    ''' WybierzDowolny or WybierzBrak.
    ''' </summary>
    Dim ProcToRunAfterClick As EventHandler = Nothing

    Public Sub DodajUruchomienieProceduryPoZmianieWyboru(AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    Public ReadOnly Property WybraneId As Integer
        Get
            ' An empty selection also gives 0, the same id as "dowolny". Use WybranaOpcjaDowolny
            ' to tell the two apart. Tag holds the id that DodajPozycje set.
            Return If(LWybrany Is Nothing, 0, CInt(LWybrany.Tag))
        End Get
    End Property

    Public ReadOnly Property WybranaOpcjaDowolny As Boolean
        Get
            Return LWybrany IsNot Nothing AndAlso LWybrany Is MnuDowolny
        End Get
    End Property

    Public ReadOnly Property WybranaOpcjaBrak As Boolean
        Get
            Return LWybrany IsNot Nothing AndAlso LWybrany Is MnuBrak
        End Get
    End Property

    ''' <summary>
    ''' Ostatni argument przyjmowany jak u wywołujących; nie zmienia działania.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, CzyJestOpcjaDowolny As Boolean, TekstDowolny As String, CzyJestOpcjaBrak As Boolean, TekstBrak As String, Rezerwa As Boolean) As Boolean
        Llnk = LinkLabelWinForm
        Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
        Llnk.LinkColor = SystemColors.WindowText
        Llnk.AutoSize = True
        ' Clearing the items and the selection lets Init rebuild the menu when it is called again.
        LMnu.Items.Clear() : LWybrany = Nothing
        ' The special options go in first, then a separator. Real items added later by Dodaj land
        ' below them.
        If CzyJestOpcjaDowolny Then MnuDowolny = DodajPozycje(TekstDowolny, 0, Nothing, "")
        If CzyJestOpcjaBrak Then MnuBrak = DodajPozycje(TekstBrak, -1, Nothing, "")
        If CzyJestOpcjaDowolny Or CzyJestOpcjaBrak Then LMnu.Items.Add(New ToolStripSeparator)
        ' Removing the handler before adding it keeps a single handler when Init runs again on the
        ' same LinkLabel. RemoveHandler does nothing if the handler was not attached.
        RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
        AddHandler Llnk.LinkClicked, AddressOf lnk_click
        Return True
    End Function

    ''' <summary>Kolejne pozycje z tablicy tekstów dostają id od PierwszeId w górę.</summary>
    Public Function Dodaj(Teksty() As String, PierwszeId As Integer, IdDoWybrania As Integer) As Boolean
        For i As Integer = 0 To Teksty.Length - 1
            ' With PierwszeId 10 and three texts, the ids are 10, 11 and 12. IdDoWybrania 11
            ' checks the second item. If no id matches, nothing is selected.
            Dodaj(Teksty(i), PierwszeId + i, PierwszeId + i = IdDoWybrania, Nothing, "")
        Next
        Return True
    End Function

    Public Function Dodaj(Tabela As DataTable, KolumnaId As String, KolumnaTekst As String, IdDoWybrania As Integer, KolumnaSymbol As String) As Boolean
        For Each Row As DataRow In Tabela.Rows
            ' The columns go through CStr and CInt, so a DBNull in the id or text column throws.
            ' An empty KolumnaSymbol gives every item an empty Name.
            Dodaj(CStr(Row(KolumnaTekst)), CInt(Row(KolumnaId)), CInt(Row(KolumnaId)) = IdDoWybrania, Nothing, If(String.IsNullOrEmpty(KolumnaSymbol), "", CStr(Row(KolumnaSymbol))))
        Next
        Return True
    End Function

    Public Function Dodaj(Tekst As String, Id As Integer, Wybierz As Boolean, Obrazek As Image, Symbol As String) As Boolean
        Dim Poz As ToolStripMenuItem = DodajPozycje(Tekst, Id, Obrazek, Symbol)
        If Wybierz Then MenuCheck(Poz)
        Return True
    End Function

    Public Function WybierzOpcjeID(Id As Integer) As Boolean
        For Each Poz As ToolStripItem In LMnu.Items
            ' Separators and the special options are skipped, so ids 0 and -1 never select
            ' "dowolny" or "brak" here. With duplicate ids the first one wins. When nothing
            ' matches, the method returns False and the selection stays as it was.
            If TypeOf Poz Is ToolStripMenuItem AndAlso Poz IsNot MnuDowolny AndAlso Poz IsNot MnuBrak AndAlso CInt(Poz.Tag) = Id Then MenuCheck(Poz) : Return True
        Next
        Return False
    End Function

    Public Function WybierzDowolny() As Boolean
        If MnuDowolny Is Nothing Then Return False
        MenuCheck(MnuDowolny)
        Return True
    End Function

    Public Function WybierzBrak() As Boolean
        If MnuBrak Is Nothing Then Return False
        MenuCheck(MnuBrak)
        Return True
    End Function

    ''' <summary>Usuwa pozycje rzeczywiste; opcje "dowolny" i "brak" zostają.</summary>
    Public Sub Czysc()
        ' The loop walks backwards so that RemoveAt does not shift items it has not yet visited.
        ' Separators stay in the menu.
        For i As Integer = LMnu.Items.Count - 1 To 0 Step -1
            If TypeOf LMnu.Items(i) Is ToolStripMenuItem AndAlso LMnu.Items(i) IsNot MnuDowolny AndAlso LMnu.Items(i) IsNot MnuBrak Then LMnu.Items.RemoveAt(i)
        Next
        ' A removed item can no longer be the selection, so it is dropped and WybraneId becomes 0.
        ' The link text is not changed and the handler is not called.
        If LWybrany IsNot MnuDowolny AndAlso LWybrany IsNot MnuBrak Then LWybrany = Nothing
    End Sub

    Private Function DodajPozycje(Tekst As String, Id As Integer, Obrazek As Image, Symbol As String) As ToolStripMenuItem
        ' Tag carries the id that WybraneId and WybierzOpcjeID read. Name carries the symbol.
        Dim Poz As New ToolStripMenuItem(Tekst, Obrazek) With {.Tag = Id, .Name = Symbol}
        AddHandler Poz.Click, AddressOf Mnu_Click
        LMnu.Items.Add(Poz)
        Return Poz
    End Function

    Private Sub lnk_click(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' The menu opens just under the link, lined up with its left edge.
        LMnu.Show(Llnk, 0, Llnk.Height)
    End Sub

    Private Sub Mnu_Click(sender As Object, e As EventArgs)
        ' Clicking the item that is already selected selects it again and fires the handler again.
        MenuCheck(CType(sender, ToolStripMenuItem))
    End Sub

    Private Sub MenuCheck(MenuPoz As ToolStripMenuItem)
        If LWybrany IsNot Nothing Then LWybrany.Checked = False
        MenuPoz.Checked = True
        LWybrany = MenuPoz
        Llnk.Text = MenuPoz.Text & " ▼"
        If ProcToRunAfterClick IsNot Nothing Then ProcToRunAfterClick.Invoke(Me, Nothing)
    End Sub
End Class
