' Binds a LinkLabel to a drop-down menu listing the active rows of dbo.sl_Magazyn, plus an
' optional "(dowolny)" entry, and keeps the chosen warehouse's id, name and flags. Init must run
' first: it loads the rows, builds one menu item per row, wires the click handlers and preselects
' the starting warehouse. Every selection goes through MnuMag_Click or MnuDowolny_Click, whether
' it comes from a user click, from Init or from WybierzMagazyn. Those handlers store the values
' and then call MenuCheck, which moves the check mark, rewrites the link text, raises
' PoZmianieMagazynu and runs the registered callback. Zakoncz restores the original link text and
' detaches the handlers.
Option Explicit On
Public Class GT_WyborMagazynu

    ''' <summary>
    ''' Raised from MenuCheck after every selection, including the one made inside Init, so a
    ''' subscriber attached before Init also gets the initial selection.
    ''' </summary>
    Public Event PoZmianieMagazynu()

    Dim Llnk As LinkLabel = Nothing
    Dim LMnu As ContextMenuStrip = Nothing
    ''' <summary>
    ''' -1 means "(dowolny)" is selected, and it is also the value before any selection.
    ''' </summary>
    Dim LMagazynId As Integer = -1
    Dim LMagazynNazwa As String = ""
    Dim LMagazynDowolny As Boolean = False
    Dim LMagazynGlowny As Boolean = False
    Dim LInited As Boolean = False
    ''' <summary>
    ''' Captured in Init so that Zakoncz can put the link's text back.
    ''' </summary>
    Dim LPierwotnyTekstLinka As String = ""

    Dim MnuDowolny As ToolStripMenuItem = Nothing
    ''' <summary>
    ''' Runs parallel to the LDTMagazyn rows: item i shows row i and carries i in its Tag.
    ''' </summary>
    Dim MnuMag() As ToolStripMenuItem = {}
    Dim ToolStripSeparator1 As ToolStripSeparator = Nothing

    ''' <summary>
    ''' Holds a single callback, so a second registration replaces the first; it is invoked after
    ''' the event, with Nothing as EventArgs.
    ''' </summary>
    Dim ProcToRunAfterClick As EventHandler = Nothing

    Public Sub DodajUruchomienieProceduryPoZmianieMagazynu(AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub

    Public ReadOnly Property MagazynId As Integer
        Get
            Return LMagazynId
        End Get
    End Property

    Public ReadOnly Property Zainicjowany As Boolean
        Get
            Return LInited
        End Get
    End Property

    ''' <summary>
    ''' Usable only after Init has assigned Llnk.
    ''' </summary>
    Public Property Visible As Boolean
        Get
            Return Llnk.Visible
        End Get
        Set(Wartosc As Boolean)
            Llnk.Visible = Wartosc
        End Set
    End Property

    Public ReadOnly Property MagazynNazwa As String
        Get
            Return LMagazynNazwa
        End Get
    End Property


    Public ReadOnly Property MagazynDowolny As Boolean
        Get
            Return LMagazynDowolny
        End Get
    End Property

    Public ReadOnly Property MagazynGlowny As Boolean
        Get
            Return LMagazynGlowny
        End Get
    End Property


    ''' <summary>
    ''' Rows from Init, ordered by mag_Symbol; the indexes match MnuMag, and row 0 is the fallback
    ''' when no warehouse is flagged as main.
    ''' </summary>
    Dim LDTMagazyn As New DataTable
    ''' <summary>
    ''' Remembered so that WybierzMagazyn can refuse -1 when no "(dowolny)" entry was built.
    ''' </summary>
    Dim LCzyJestOpcjaDowolny As Boolean = False


    ''' <summary>
    ''' A negative start value selects "(dowolny)", 0 selects the mag_Glowny row, and a positive
    ''' value selects that mag_Id. Returns False when the query fails or the id is not among the
    ''' active rows, and the result also sets Zainicjowany.
    ''' </summary>
    Public Function Init(LinkLabelWinForm As LinkLabel, GTSqlConnection As SqlClient.SqlConnection, MagazynWybranyStartowy As Integer, CzyJestOpcjaDowolny As Boolean) As Boolean
        Dim OK As Boolean = True, PozCheck As Integer = -1

        'walidacje 
        If MagazynWybranyStartowy < 0 AndAlso
            Not CzyJestOpcjaDowolny Then
            Throw New Exception("Wybrano magazyn dowolny jako startowy, a wyłączona opcja magazynu dowolnego.")
        End If

        ' mag_Nazwa is rebuilt as the symbol plus the name: symbol "A1" and name "Sklep" give "A1
        ' - Sklep", which becomes the menu text and the link text.
        If sql_Select(GTSqlConnection, True, LDTMagazyn, "Select mag_Id, mag_symbol, mag_symbol +' - '+mag_Nazwa as mag_Nazwa, mag_Opis, mag_Glowny FROM dbo.sl_Magazyn " &
                       "WHERE mag_Status=1 ORDER BY mag_Symbol", "Błąd odczytu listy magazynów", Nothing, 1500, Nothing) Then
            ' An empty list throws rather than returning False.
            If LDTMagazyn.Rows.Count = 0 Then Throw New Exception("Brak magazynów w Subiekcie GT")

            LMnu = New ContextMenuStrip

            Llnk = LinkLabelWinForm

            LPierwotnyTekstLinka = Llnk.Text

            Llnk.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
            Llnk.ActiveLinkColor = System.Drawing.SystemColors.Highlight
            Llnk.AutoSize = True
            Llnk.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
            Llnk.LinkColor = System.Drawing.SystemColors.WindowText
            Llnk.MinimumSize = New System.Drawing.Size(0, 20)

            LMnu.SuspendLayout()
            LMnu.Items.Clear()
            If CzyJestOpcjaDowolny Then
                MnuDowolny = New System.Windows.Forms.ToolStripMenuItem()
                ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
                LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {
                            Me.MnuDowolny, ToolStripSeparator1})
                '
                'MnuDowolny
                '
                Me.MnuDowolny.Name = "MnuDowolny"
                Me.MnuDowolny.Size = New System.Drawing.Size(163, 22)
                Me.MnuDowolny.Text = "(dowolny)"
                '
                'ToolStripSeparator1
                '
                Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
                Me.ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)

                LCzyJestOpcjaDowolny = True

                RemoveHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
                AddHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
            End If

            For poz As Integer = 0 To LDTMagazyn.Rows.Count - 1
                Dim dr As DataRow = LDTMagazyn.Rows(poz)

                ' Grows the array by one per row, so it ends with as many items as there are rows.
                ReDim Preserve MnuMag(poz)

                MnuMag(poz) = New System.Windows.Forms.ToolStripMenuItem()
                LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {
                            MnuMag(poz)})
                '
                'MnuMag
                '
                MnuMag(poz).Name = CStr(dr.Item("mag_symbol"))
                MnuMag(poz).Size = New System.Drawing.Size(163, 22)
                MnuMag(poz).Text = CStr(dr.Item("mag_nazwa"))
                ' MnuMag_Click reads this row index back to find the selected row.
                MnuMag(poz).Tag = poz

                RemoveHandler MnuMag(poz).Click, AddressOf MnuMag_Click
                AddHandler MnuMag(poz).Click, AddressOf MnuMag_Click

                ' If several rows are flagged as main, the last one in symbol order wins, because
                ' each match overwrites PozCheck.
                If MagazynWybranyStartowy = 0 AndAlso
                    CBool(dr.Item("mag_Glowny")) Then
                    'magazyn wybrany to na start mag glowny
                    PozCheck = poz
                End If

                If MagazynWybranyStartowy > 0 AndAlso
                    dr.Item("mag_Id") = MagazynWybranyStartowy Then
                    'magazyn wybrany na start
                    PozCheck = poz
                End If
            Next

            ' Removing before adding keeps a single handler if Init runs again with the same
            ' LinkLabel, so one click does not open the menu twice.
            RemoveHandler Llnk.LinkClicked, AddressOf lnk_click

            AddHandler Llnk.LinkClicked, AddressOf lnk_click
            LMnu.Size = New System.Drawing.Size(164, 286)
            LMnu.ResumeLayout(False)
            ' Tag holds the currently checked item, and it is cleared so that MenuCheck has
            ' nothing to uncheck on the first selection.
            LMnu.Tag = Nothing

            If MagazynWybranyStartowy < 0 Then
                ' Calling the handler directly sets the values, the link text and the event
                ' exactly as a click would.
                MnuDowolny_Click(MnuDowolny, Nothing)
            Else
                'jest magazyn wybrany na starcie - sprawdzamy czy zostal wybrany	
                If PozCheck < 0 Then
                    'nie jest to mag gl co prawda,  a jest wymagany wybor, wiec wymuszamy na najnizszy
                    If MagazynWybranyStartowy = 0 Then
                        ' No warehouse is flagged as main, so the first row by mag_Symbol is
                        ' selected.
                        PozCheck = 0
                    Else
                        'nie znaleziono odpowiedniego magazynu - NIE !
                        OK = False
                    End If
                End If

                ' For an unknown positive id nothing is selected: the id stays -1 and the link
                ' keeps its original text.
                If PozCheck > -1 Then
                    'znaleziono magazyn do wyswietlenia, ma byc wlasnie ten wybrany na start, lub pewnie gl, tylko ze nie ma go oznaczonego jako gl, a wybrany magazyn ma byc gl,bez wymuszania wyboru
                    MnuMag_Click(MnuMag(PozCheck), Nothing)
                End If
            End If
        Else
            OK = False
        End If
        Init = OK
        LInited = OK
    End Function

    ''' <summary>
    ''' Uses the rows loaded by Init and the same negative, zero and positive convention. An unknown
    ''' id returns False and leaves the current selection unchanged.
    ''' </summary>
    Public Function WybierzMagazyn(MagId As Integer) As Boolean
        Dim OK As Boolean = True, PozCheck As Integer = -1

        For poz As Integer = 0 To LDTMagazyn.Rows.Count - 1
            Dim dr As DataRow = LDTMagazyn.Rows(poz)

            If MagId = 0 AndAlso
                CBool(dr.Item("mag_Glowny")) Then
                'magazyn wybrany to na start mag glowny
                PozCheck = poz
            End If

            If MagId > 0 AndAlso
                dr.Item("mag_Id") = MagId Then
                'magazyn wybrany 
                PozCheck = poz
            End If
        Next

        If MagId < 0 Then
            ' A negative id fails when Init did not build the "(dowolny)" entry.
            If LCzyJestOpcjaDowolny Then MnuDowolny_Click(MnuDowolny, Nothing) Else OK = False
        Else
            'jest magazyn wybrany na starcie - sprawdzamy czy zostal wybrany	
            If PozCheck < 0 Then
                'nie jest to mag gl co prawda,  a jest wymagany wybor, wiec wymuszamy na najnizszy
                If MagId = 0 Then
                    PozCheck = 0
                Else
                    'nie znaleziono odpowiedniego magazynu - NIE !
                    OK = False
                End If
            End If

            If PozCheck > -1 Then
                'znaleziono magazyn do wyswietlenia, ma byc wlasnie ten wybrany na start, lub pewnie gl, tylko ze nie ma go oznaczonego jako gl, a wybrany magazyn ma byc gl,bez wymuszania wyboru
                MnuMag_Click(MnuMag(PozCheck), Nothing)
            End If
        End If

        WybierzMagazyn = OK
    End Function

    Public Sub Zakoncz()
        ' Does nothing unless Init succeeded; the menu and the last selected values stay as they
        ' are.
        If LInited Then
            Llnk.Text = LPierwotnyTekstLinka

            For Each m In MnuMag
                RemoveHandler m.Click, AddressOf MnuMag_Click
            Next
            If LCzyJestOpcjaDowolny Then
                RemoveHandler MnuDowolny.Click, AddressOf MnuDowolny_Click
            End If
            RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
        End If
    End Sub

    Private Sub lnk_click(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim lnk As LinkLabel = CType(sender, LinkLabel)
        ' Opens the menu just below the link's bottom edge.
        LMnu.Show(lnk, 0, lnk.Height)
    End Sub

    ''' <summary>
    ''' A non-empty text overrides the link caption; every caller here passes Nothing, so the item's
    ''' own text is used.
    ''' </summary>
    Private Sub MenuCheck(MenuPoz As ToolStripMenuItem, text As String)
        Try
            If Not MenuPoz Is Nothing Then
                ' The owner is the menu the item was added to; its Tag remembers the previously
                ' checked item, so only one entry is checked at a time.
                Dim m As ContextMenuStrip = CType(MenuPoz.Owner, ContextMenuStrip)
                If Not m.Tag Is Nothing Then
                    CType(m.Tag, ToolStripMenuItem).Checked = False
                End If
                MenuPoz.Checked = True
                m.Tag = MenuPoz

                If Not text Is Nothing AndAlso
                    Not String.IsNullOrEmpty(text) Then
                    ' The arrow suffix shows that the link opens a drop-down.
                    Llnk.Text = text & " ▼"
                Else
                    Llnk.Text = MenuPoz.Text & " ▼"
                End If
                ' The click handlers update the properties before calling this method, so
                ' subscribers and the callback read the new selection.
                RaiseEvent PoZmianieMagazynu()
                If Not ProcToRunAfterClick Is Nothing Then
                    'uruchamianie dodatkowej procedury
                    ProcToRunAfterClick.Invoke(Me, Nothing)
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from a subscriber or the callback, is passed to blad
            ' here and does not reach Init, WybierzMagazyn or the click.
            blad("Błąd wyboru magazynu", ex, Nothing, Nothing)
        End Try
    End Sub

    Private Sub MnuDowolny_Click(sender As Object, e As EventArgs)
        ' -1 matches the value that Init and WybierzMagazyn take for "(dowolny)".
        LMagazynId = -1
        LMagazynNazwa = "(dowolny)"
        LMagazynDowolny = True
        LMagazynGlowny = False
        MenuCheck(MnuDowolny, Nothing)

    End Sub

    Private Sub MnuMag_Click(sender As Object, e As EventArgs)
        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        LMagazynDowolny = False

        ' The Tag set in Init gives the row from which the id, the main flag and the "symbol -
        ' name" text are read.
        Dim poz As Integer = CInt(mnu.Tag)
        LMagazynId = CInt(LDTMagazyn.Rows(poz).Item("mag_id"))
        LMagazynGlowny = CBool(LDTMagazyn.Rows(poz).Item("mag_Glowny"))
        LMagazynNazwa = CStr(LDTMagazyn.Rows(poz).Item("mag_Nazwa"))

        MenuCheck(mnu, Nothing)
    End Sub
End Class
