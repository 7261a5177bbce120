Option Explicit On
''' <summary>
''' Wybór wielu opcji z menu pod LinkLabel, z opcją "dowolny" (id -1). Identyfikatory wybranych
''' pozycji są też dostępne jako lista do SQL IN.
''' </summary>
Public Class Wybor_Opcji
    ''' <summary>
    ''' Mnemonik becomes the menu item's Name, and UstawTekst shows it in the link for checked
    ''' items.
    ''' </summary>
    Public Structure StrDaneOpcjiPozycje
        Dim Id As Integer
        Dim Tekst As String
        Dim Mnemonik As String
    End Structure

    Dim Llnk As LinkLabel = Nothing
    Dim LMnu As New ContextMenuStrip
    Dim MnuDowolny As ToolStripMenuItem = Nothing
    Dim LTekstDowolny As String = ""
    ''' <summary>
    ''' Holds only the real options, not the title, "dowolny" or the separator. Every id lookup and
    ''' checked-state test reads this list.
    ''' </summary>
    Dim LPozycje As New List(Of ToolStripMenuItem)
    Dim ProcToRunAfterClick As EventHandler = Nothing

    Public Shared Function PozycjaOpcji(Id As Integer, Tekst As String, Mnemonik As String) As StrDaneOpcjiPozycje
        Return New StrDaneOpcjiPozycje With {.Id = Id, .Tekst = Tekst, .Mnemonik = Mnemonik}
    End Function

    Public Sub DodajUruchomienieProceduryPoKliknieciu(AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    ''' <summary>
    ''' Trzy ostatnie argumenty przyjmowane jak u wywołujących; nie zmieniają działania.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, Tytul As String, Pozycje As List(Of StrDaneOpcjiPozycje), CzyJestOpcjaDowolny As Boolean, TekstDowolny As String,
                         Rezerwa1 As Boolean, Rezerwa2 As Object, Rezerwa3 As Boolean) As Boolean
        Llnk = LinkLabelWinForm
        Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
        Llnk.LinkColor = SystemColors.WindowText
        Llnk.AutoSize = True
        LMnu.Items.Clear() : LPozycje.Clear()
        ' A bold ToolStripLabel title comes first. It is not a menu item, so it cannot be chosen.
        LMnu.Items.Add(New ToolStripLabel(Tytul) With {.Font = New Font(LMnu.Font, FontStyle.Bold)})
        LTekstDowolny = TekstDowolny
        If CzyJestOpcjaDowolny Then
            MnuDowolny = New ToolStripMenuItem("(" & TekstDowolny & ")") With {.Tag = -1}
            AddHandler MnuDowolny.Click, AddressOf Mnu_Click
            LMnu.Items.Add(MnuDowolny) : LMnu.Items.Add(New ToolStripSeparator)
        End If
        For Each Poz As StrDaneOpcjiPozycje In Pozycje
            Dim Mnu As New ToolStripMenuItem(Poz.Tekst) With {.Tag = Poz.Id, .Name = Poz.Mnemonik}
            AddHandler Mnu.Click, AddressOf Mnu_Click
            LMnu.Items.Add(Mnu) : LPozycje.Add(Mnu)
        Next
        RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
        AddHandler Llnk.LinkClicked, AddressOf lnk_click
        ' Returns False when Pozycje is empty, although the menu and the link handler are still
        ' set up.
        Return LPozycje.Count > 0
    End Function

    ''' <summary>Id -1 to opcja "dowolny": zaznaczona odznacza pozostałe pozycje.</summary>
    Public Function ZaznaczID(Id As Integer, Wartosc As Boolean) As Boolean
        If Id = -1 Then
            If MnuDowolny Is Nothing Then Return False
            MnuDowolny.Checked = Wartosc
            ' Checking "dowolny" unchecks every real item. Unchecking it leaves them unchanged.
            If Wartosc Then LPozycje.ForEach(Sub(m) m.Checked = False)
        Else
            ' With duplicate ids, only the first matching item is changed.
            Dim Mnu As ToolStripMenuItem = LPozycje.Find(Function(m) CInt(m.Tag) = Id)
            If Mnu Is Nothing Then Return False
            Mnu.Checked = Wartosc
            ' "dowolny" follows the real items: it is checked exactly when none of them is.
            ' Unchecking the last checked item checks "dowolny" again.
            If MnuDowolny IsNot Nothing Then MnuDowolny.Checked = Not LPozycje.Exists(Function(m) m.Checked)
        End If
        UstawTekst()
        Return True
    End Function

    Public ReadOnly Property IsDowolneChecked As Boolean
        Get
            Return MnuDowolny IsNot Nothing AndAlso MnuDowolny.Checked
        End Get
    End Property

    Public ReadOnly Property ZaznaczoneID As Integer()
        Get
            ' When "dowolny" is checked the result is {-1}. With no "dowolny" option and nothing
            ' checked, the array is empty and ZaznaczoneIdSQLStr is "".
            If IsDowolneChecked Then Return New Integer() {-1}
            Return LPozycje.FindAll(Function(m) m.Checked).ConvertAll(Function(m) CInt(m.Tag)).ToArray()
        End Get
    End Property

    Public ReadOnly Property WszystkieID As Integer()
        Get
            Return LPozycje.ConvertAll(Function(m) CInt(m.Tag)).ToArray()
        End Get
    End Property

    Public ReadOnly Property ZaznaczoneIdSQLStr As String
        Get
            ' Checked ids 3 and 7 give "3,7". "dowolny" gives "-1".
            Return String.Join(",", ZaznaczoneID)
        End Get
    End Property

    Public ReadOnly Property WszystkieIdSQLStr As String
        Get
            Return String.Join(",", WszystkieID)
        End Get
    End Property

    Private Sub lnk_click(sender As Object, e As LinkLabelLinkClickedEventArgs)
        LMnu.Show(Llnk, 0, Llnk.Height)
    End Sub

    Private Sub Mnu_Click(sender As Object, e As EventArgs)
        Dim Mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Items do not toggle themselves on click, so Not Checked inverts a real item. A click on
        ' "dowolny" always checks it and never unchecks it.
        ZaznaczID(CInt(Mnu.Tag), Mnu Is MnuDowolny OrElse Not Mnu.Checked)
        ' Fires after clicks only. ZaznaczID called from code does not fire it.
        If ProcToRunAfterClick IsNot Nothing Then ProcToRunAfterClick.Invoke(Me, Nothing)
    End Sub

    Private Sub UstawTekst()
        Dim Wybrane As List(Of ToolStripMenuItem) = LPozycje.FindAll(Function(m) m.Checked)
        ' The link shows TekstDowolny, without the parentheses, when "dowolny" or nothing is
        ' checked. Otherwise it lists the mnemonics: "A" and "B" give "A, B ▼".
        Llnk.Text = If(IsDowolneChecked OrElse Wybrane.Count = 0, LTekstDowolny, String.Join(", ", Wybrane.ConvertAll(Function(m) m.Name))) & " ▼"
    End Sub
End Class
