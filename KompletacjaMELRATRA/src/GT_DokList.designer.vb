Partial Class GT_DokList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PanelMenu = New System.Windows.Forms.FlowLayoutPanel()
        Me.lb_Okres = New System.Windows.Forms.Label()
        Me.lk_Okres = New System.Windows.Forms.LinkLabel()
        Me.lb_dokument = New System.Windows.Forms.Label()
        Me.lk_Dokument = New System.Windows.Forms.LinkLabel()
        Me.lb_Magazyn = New System.Windows.Forms.Label()
        Me.lk_Magazyn = New System.Windows.Forms.LinkLabel()
        Me.lb_Flaga = New System.Windows.Forms.Label()
        Me.lk_Flaga = New System.Windows.Forms.LinkLabel()
        Me.lb_Kategoria = New System.Windows.Forms.Label()
        Me.lk_Kategoria = New System.Windows.Forms.LinkLabel()
        Me.lb_Status = New System.Windows.Forms.Label()
        Me.lk_Status = New System.Windows.Forms.LinkLabel()
        Me.lb_Rezerwacja = New System.Windows.Forms.Label()
        Me.lk_Rezerwacja = New System.Windows.Forms.LinkLabel()
        Me.PanelF8 = New System.Windows.Forms.Panel()
        Me.bt_F8_Czysc = New System.Windows.Forms.Button()
        Me.bt_F8_Zamknij = New System.Windows.Forms.Button()
        Me.bt_F8_OK = New System.Windows.Forms.Button()
        Me.tx_F8 = New System.Windows.Forms.TextBox()
        Me.lb_Wybierz = New System.Windows.Forms.Label()
        Me.PanelDown = New System.Windows.Forms.Panel()
        Me.lb_IloscDok = New System.Windows.Forms.Label()
        Me.lk_ZaznaczDok = New System.Windows.Forms.LinkLabel()
        Me.lk_Odswiez = New System.Windows.Forms.LinkLabel()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        Me.bt_Ok = New System.Windows.Forms.Button()
        Me.PanelDok = New System.Windows.Forms.Panel()
        Me.dgv_dok = New System.Windows.Forms.DataGridView()
        Me.CMnu_Zaznacz = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ZaznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OdznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.OdwrocZaznacznieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.WybierzZaznaczoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelMenu.SuspendLayout()
        Me.PanelF8.SuspendLayout()
        Me.PanelDown.SuspendLayout()
        Me.PanelDok.SuspendLayout()
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMnu_Zaznacz.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelMenu
        '
        Me.PanelMenu.AutoSize = True
        Me.PanelMenu.Controls.Add(Me.lb_Okres)
        Me.PanelMenu.Controls.Add(Me.lk_Okres)
        Me.PanelMenu.Controls.Add(Me.lb_dokument)
        Me.PanelMenu.Controls.Add(Me.lk_Dokument)
        Me.PanelMenu.Controls.Add(Me.lb_Magazyn)
        Me.PanelMenu.Controls.Add(Me.lk_Magazyn)
        Me.PanelMenu.Controls.Add(Me.lb_Flaga)
        Me.PanelMenu.Controls.Add(Me.lk_Flaga)
        Me.PanelMenu.Controls.Add(Me.lb_Kategoria)
        Me.PanelMenu.Controls.Add(Me.lk_Kategoria)
        Me.PanelMenu.Controls.Add(Me.lb_Status)
        Me.PanelMenu.Controls.Add(Me.lk_Status)
        Me.PanelMenu.Controls.Add(Me.lb_Rezerwacja)
        Me.PanelMenu.Controls.Add(Me.lk_Rezerwacja)
        Me.PanelMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMenu.Location = New System.Drawing.Point(0, 0)
        Me.PanelMenu.Name = "PanelMenu"
        Me.PanelMenu.Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.PanelMenu.Size = New System.Drawing.Size(1119, 23)
        Me.PanelMenu.TabIndex = 3
        '
        'lb_Okres
        '
        Me.lb_Okres.AutoSize = True
        Me.lb_Okres.Location = New System.Drawing.Point(3, 10)
        Me.lb_Okres.Name = "lb_Okres"
        Me.lb_Okres.Size = New System.Drawing.Size(38, 13)
        Me.lb_Okres.TabIndex = 0
        Me.lb_Okres.Text = "Okres:"
        Me.lb_Okres.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_Okres
        '
        Me.lk_Okres.AutoSize = True
        Me.lk_Okres.LinkColor = System.Drawing.Color.Black
        Me.lk_Okres.Location = New System.Drawing.Point(47, 10)
        Me.lk_Okres.Name = "lk_Okres"
        Me.lk_Okres.Size = New System.Drawing.Size(45, 13)
        Me.lk_Okres.TabIndex = 1
        Me.lk_Okres.TabStop = True
        Me.lk_Okres.Text = "Wybierz"
        '
        'lb_dokument
        '
        Me.lb_dokument.AutoSize = True
        Me.lb_dokument.Location = New System.Drawing.Point(98, 10)
        Me.lb_dokument.Name = "lb_dokument"
        Me.lb_dokument.Size = New System.Drawing.Size(99, 13)
        Me.lb_dokument.TabIndex = 2
        Me.lb_dokument.Text = "Typy Dokumentów:"
        Me.lb_dokument.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_Dokument
        '
        Me.lk_Dokument.AutoSize = True
        Me.lk_Dokument.LinkColor = System.Drawing.Color.Black
        Me.lk_Dokument.Location = New System.Drawing.Point(203, 10)
        Me.lk_Dokument.Name = "lk_Dokument"
        Me.lk_Dokument.Size = New System.Drawing.Size(45, 13)
        Me.lk_Dokument.TabIndex = 3
        Me.lk_Dokument.TabStop = True
        Me.lk_Dokument.Text = "Wybierz"
        '
        'lb_Magazyn
        '
        Me.lb_Magazyn.AutoSize = True
        Me.lb_Magazyn.Location = New System.Drawing.Point(254, 10)
        Me.lb_Magazyn.Name = "lb_Magazyn"
        Me.lb_Magazyn.Size = New System.Drawing.Size(53, 13)
        Me.lb_Magazyn.TabIndex = 4
        Me.lb_Magazyn.Text = "Magazyn:"
        Me.lb_Magazyn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_Magazyn
        '
        Me.lk_Magazyn.AutoSize = True
        Me.lk_Magazyn.LinkColor = System.Drawing.Color.Black
        Me.lk_Magazyn.Location = New System.Drawing.Point(313, 10)
        Me.lk_Magazyn.Name = "lk_Magazyn"
        Me.lk_Magazyn.Size = New System.Drawing.Size(45, 13)
        Me.lk_Magazyn.TabIndex = 5
        Me.lk_Magazyn.TabStop = True
        Me.lk_Magazyn.Text = "Wybierz"
        '
        'lb_Flaga
        '
        Me.lb_Flaga.AutoSize = True
        Me.lb_Flaga.Location = New System.Drawing.Point(364, 10)
        Me.lb_Flaga.Name = "lb_Flaga"
        Me.lb_Flaga.Size = New System.Drawing.Size(36, 13)
        Me.lb_Flaga.TabIndex = 6
        Me.lb_Flaga.Text = "Flaga:"
        Me.lb_Flaga.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_Flaga
        '
        Me.lk_Flaga.AutoSize = True
        Me.lk_Flaga.LinkColor = System.Drawing.Color.Black
        Me.lk_Flaga.Location = New System.Drawing.Point(406, 10)
        Me.lk_Flaga.Name = "lk_Flaga"
        Me.lk_Flaga.Size = New System.Drawing.Size(45, 13)
        Me.lk_Flaga.TabIndex = 7
        Me.lk_Flaga.TabStop = True
        Me.lk_Flaga.Text = "Wybierz"
        '
        'lb_Kategoria
        '
        Me.lb_Kategoria.AutoSize = True
        Me.lb_Kategoria.Location = New System.Drawing.Point(457, 10)
        Me.lb_Kategoria.Name = "lb_Kategoria"
        Me.lb_Kategoria.Size = New System.Drawing.Size(55, 13)
        Me.lb_Kategoria.TabIndex = 8
        Me.lb_Kategoria.Text = "Kategoria:"
        Me.lb_Kategoria.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_Kategoria
        '
        Me.lk_Kategoria.AutoSize = True
        Me.lk_Kategoria.LinkColor = System.Drawing.Color.Black
        Me.lk_Kategoria.Location = New System.Drawing.Point(518, 10)
        Me.lk_Kategoria.Name = "lk_Kategoria"
        Me.lk_Kategoria.Size = New System.Drawing.Size(45, 13)
        Me.lk_Kategoria.TabIndex = 9
        Me.lk_Kategoria.TabStop = True
        Me.lk_Kategoria.Text = "Wybierz"
        '
        'lb_Status
        '
        Me.lb_Status.AutoSize = True
        Me.lb_Status.Location = New System.Drawing.Point(557, 10)
        Me.lb_Status.Name = "lb_Status"
        Me.lb_Status.Size = New System.Drawing.Size(55, 13)
        Me.lb_Status.TabIndex = 10
        Me.lb_Status.Text = "Status realizacji:"
        Me.lb_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lb_Status.Visible = False
        '
        'lk_Status
        '
        Me.lk_Status.AutoSize = True
        Me.lk_Status.LinkColor = System.Drawing.Color.Black
        Me.lk_Status.Location = New System.Drawing.Point(618, 10)
        Me.lk_Status.Name = "lk_Status"
        Me.lk_Status.Size = New System.Drawing.Size(45, 13)
        Me.lk_Status.TabIndex = 11
        Me.lk_Status.TabStop = True
        Me.lk_Status.Text = "Wybierz"
        Me.lk_Status.Visible = False
        '
        'lb_Rezerwacja
        '
        Me.lb_Rezerwacja.AutoSize = True
        Me.lb_Rezerwacja.Location = New System.Drawing.Point(657, 10)
        Me.lb_Rezerwacja.Name = "lb_Rezerwacja"
        Me.lb_Rezerwacja.Size = New System.Drawing.Size(55, 13)
        Me.lb_Rezerwacja.TabIndex = 10
        Me.lb_Rezerwacja.Text = "Stan rezerwacji:"
        Me.lb_Rezerwacja.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lb_Rezerwacja.Visible = False
        '
        'lk_Rezerwacja
        '
        Me.lk_Rezerwacja.AutoSize = True
        Me.lk_Rezerwacja.LinkColor = System.Drawing.Color.Black
        Me.lk_Rezerwacja.Location = New System.Drawing.Point(718, 10)
        Me.lk_Rezerwacja.Name = "lk_Rezerwacja"
        Me.lk_Rezerwacja.Size = New System.Drawing.Size(45, 13)
        Me.lk_Rezerwacja.TabIndex = 11
        Me.lk_Rezerwacja.TabStop = True
        Me.lk_Rezerwacja.Text = "Wybierz"
        Me.lk_Rezerwacja.Visible = False
        '
        'PanelF8
        '
        Me.PanelF8.Controls.Add(Me.bt_F8_Czysc)
        Me.PanelF8.Controls.Add(Me.bt_F8_Zamknij)
        Me.PanelF8.Controls.Add(Me.bt_F8_OK)
        Me.PanelF8.Controls.Add(Me.tx_F8)
        Me.PanelF8.Controls.Add(Me.lb_Wybierz)
        Me.PanelF8.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelF8.Location = New System.Drawing.Point(0, 23)
        Me.PanelF8.Name = "PanelF8"
        Me.PanelF8.Size = New System.Drawing.Size(1119, 39)
        Me.PanelF8.TabIndex = 2
        Me.PanelF8.Visible = False
        '
        'bt_F8_Czysc
        '
        Me.bt_F8_Czysc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_F8_Czysc.Location = New System.Drawing.Point(954, 7)
        Me.bt_F8_Czysc.Name = "bt_F8_Czysc"
        Me.bt_F8_Czysc.Size = New System.Drawing.Size(75, 23)
        Me.bt_F8_Czysc.TabIndex = 3
        Me.bt_F8_Czysc.Text = "&Czyść"
        Me.bt_F8_Czysc.UseVisualStyleBackColor = True
        '
        'bt_F8_Zamknij
        '
        Me.bt_F8_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_F8_Zamknij.Location = New System.Drawing.Point(1035, 7)
        Me.bt_F8_Zamknij.Name = "bt_F8_Zamknij"
        Me.bt_F8_Zamknij.Size = New System.Drawing.Size(75, 23)
        Me.bt_F8_Zamknij.TabIndex = 4
        Me.bt_F8_Zamknij.Text = "&Zamknij"
        Me.bt_F8_Zamknij.UseVisualStyleBackColor = True
        '
        'bt_F8_OK
        '
        Me.bt_F8_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_F8_OK.Location = New System.Drawing.Point(873, 7)
        Me.bt_F8_OK.Name = "bt_F8_OK"
        Me.bt_F8_OK.Size = New System.Drawing.Size(75, 23)
        Me.bt_F8_OK.TabIndex = 2
        Me.bt_F8_OK.Text = "&Wybierz"
        Me.bt_F8_OK.UseVisualStyleBackColor = True
        '
        'tx_F8
        '
        Me.tx_F8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_F8.Location = New System.Drawing.Point(35, 9)
        Me.tx_F8.Name = "tx_F8"
        Me.tx_F8.Size = New System.Drawing.Size(832, 20)
        Me.tx_F8.TabIndex = 1
        '
        'lb_Wybierz
        '
        Me.lb_Wybierz.AutoSize = True
        Me.lb_Wybierz.Location = New System.Drawing.Point(3, 12)
        Me.lb_Wybierz.Name = "lb_Wybierz"
        Me.lb_Wybierz.Size = New System.Drawing.Size(26, 13)
        Me.lb_Wybierz.TabIndex = 0
        Me.lb_Wybierz.Text = "Filtr:"
        '
        'PanelDown
        '
        Me.PanelDown.Controls.Add(Me.lb_IloscDok)
        Me.PanelDown.Controls.Add(Me.lk_ZaznaczDok)
        Me.PanelDown.Controls.Add(Me.lk_Odswiez)
        Me.PanelDown.Controls.Add(Me.bt_Anuluj)
        Me.PanelDown.Controls.Add(Me.bt_Ok)
        Me.PanelDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelDown.Location = New System.Drawing.Point(0, 622)
        Me.PanelDown.Name = "PanelDown"
        Me.PanelDown.Size = New System.Drawing.Size(1119, 44)
        Me.PanelDown.TabIndex = 1
        '
        'lb_IloscDok
        '
        Me.lb_IloscDok.AutoSize = True
        Me.lb_IloscDok.Location = New System.Drawing.Point(245, 16)
        Me.lb_IloscDok.Name = "lb_IloscDok"
        Me.lb_IloscDok.Size = New System.Drawing.Size(99, 13)
        Me.lb_IloscDok.TabIndex = 4
        Me.lb_IloscDok.Text = "Ilość dokumentów: "
        Me.lb_IloscDok.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lk_ZaznaczDok
        '
        Me.lk_ZaznaczDok.AutoSize = True
        Me.lk_ZaznaczDok.LinkColor = System.Drawing.Color.Black
        Me.lk_ZaznaczDok.Location = New System.Drawing.Point(12, 16)
        Me.lk_ZaznaczDok.Name = "lk_ZaznaczDok"
        Me.lk_ZaznaczDok.Size = New System.Drawing.Size(105, 13)
        Me.lk_ZaznaczDok.TabIndex = 2
        Me.lk_ZaznaczDok.TabStop = True
        Me.lk_ZaznaczDok.Text = "Zaznacz Dokumenty"
        '
        'lk_Odswiez
        '
        Me.lk_Odswiez.AutoSize = True
        Me.lk_Odswiez.LinkColor = System.Drawing.Color.Black
        Me.lk_Odswiez.Location = New System.Drawing.Point(150, 16)
        Me.lk_Odswiez.Name = "lk_Odswiez"
        Me.lk_Odswiez.Size = New System.Drawing.Size(47, 13)
        Me.lk_Odswiez.TabIndex = 3
        Me.lk_Odswiez.TabStop = True
        Me.lk_Odswiez.Text = "Odśwież"
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Anuluj.Location = New System.Drawing.Point(978, 6)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(94, 32)
        Me.bt_Anuluj.TabIndex = 1
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'bt_Ok
        '
        Me.bt_Ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Ok.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Ok.Location = New System.Drawing.Point(854, 6)
        Me.bt_Ok.Name = "bt_Ok"
        Me.bt_Ok.Size = New System.Drawing.Size(94, 32)
        Me.bt_Ok.TabIndex = 0
        Me.bt_Ok.Text = "&OK"
        Me.bt_Ok.UseVisualStyleBackColor = True
        '
        'PanelDok
        '
        Me.PanelDok.Controls.Add(Me.dgv_dok)
        Me.PanelDok.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDok.Location = New System.Drawing.Point(0, 62)
        Me.PanelDok.Name = "PanelDok"
        Me.PanelDok.Size = New System.Drawing.Size(1119, 560)
        Me.PanelDok.TabIndex = 0
        '
        'dgv_dok
        '
        Me.dgv_dok.AllowUserToAddRows = False
        Me.dgv_dok.AllowUserToDeleteRows = False
        Me.dgv_dok.AllowUserToOrderColumns = True
        Me.dgv_dok.AllowUserToResizeRows = False
        Me.dgv_dok.BackgroundColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_dok.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv_dok.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_dok.ContextMenuStrip = Me.CMnu_Zaznacz
        Me.dgv_dok.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_dok.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgv_dok.Location = New System.Drawing.Point(0, 0)
        Me.dgv_dok.Name = "dgv_dok"
        Me.dgv_dok.ReadOnly = True
        Me.dgv_dok.RowHeadersVisible = False
        Me.dgv_dok.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_dok.Size = New System.Drawing.Size(1119, 560)
        Me.dgv_dok.TabIndex = 0
        '
        'CMnu_Zaznacz
        '
        Me.CMnu_Zaznacz.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZaznaczWszystkieToolStripMenuItem, Me.OdznaczWszystkieToolStripMenuItem, Me.ToolStripSeparator1, Me.OdwrocZaznacznieToolStripMenuItem, Me.ToolStripSeparator2, Me.WybierzZaznaczoneToolStripMenuItem})
        Me.CMnu_Zaznacz.Name = "CMnu_Zaznacz"
        Me.CMnu_Zaznacz.Size = New System.Drawing.Size(180, 104)
        '
        'ZaznaczWszystkieToolStripMenuItem
        '
        Me.ZaznaczWszystkieToolStripMenuItem.Name = "ZaznaczWszystkieToolStripMenuItem"
        Me.ZaznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ZaznaczWszystkieToolStripMenuItem.Text = "&Zaznacz Wszystkie"
        '
        'OdznaczWszystkieToolStripMenuItem
        '
        Me.OdznaczWszystkieToolStripMenuItem.Name = "OdznaczWszystkieToolStripMenuItem"
        Me.OdznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OdznaczWszystkieToolStripMenuItem.Text = "&Odznacz Wszystkie"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(176, 6)
        '
        'OdwrocZaznacznieToolStripMenuItem
        '
        Me.OdwrocZaznacznieToolStripMenuItem.Name = "OdwrocZaznacznieToolStripMenuItem"
        Me.OdwrocZaznacznieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OdwrocZaznacznieToolStripMenuItem.Text = "Odw&róć zaznacznie"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(176, 6)
        '
        'WybierzZaznaczoneToolStripMenuItem
        '
        Me.WybierzZaznaczoneToolStripMenuItem.Name = "WybierzZaznaczoneToolStripMenuItem"
        Me.WybierzZaznaczoneToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.WybierzZaznaczoneToolStripMenuItem.Text = "Wybierz z&aznaczone"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'GT_DokList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_Anuluj
        Me.ClientSize = New System.Drawing.Size(1119, 666)
        Me.Controls.Add(Me.PanelDok)
        Me.Controls.Add(Me.PanelDown)
        Me.Controls.Add(Me.PanelF8)
        Me.Controls.Add(Me.PanelMenu)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "GT_DokList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lista Dokumentów"
        Me.PanelMenu.ResumeLayout(False)
        Me.PanelMenu.PerformLayout()
        Me.PanelF8.ResumeLayout(False)
        Me.PanelF8.PerformLayout()
        Me.PanelDown.ResumeLayout(False)
        Me.PanelDown.PerformLayout()
        Me.PanelDok.ResumeLayout(False)
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMnu_Zaznacz.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelMenu As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lb_Okres As System.Windows.Forms.Label
    Friend WithEvents lk_Okres As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_dokument As System.Windows.Forms.Label
    Friend WithEvents lk_Dokument As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Magazyn As System.Windows.Forms.Label
    Friend WithEvents lk_Magazyn As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Flaga As System.Windows.Forms.Label
    Friend WithEvents lk_Flaga As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Kategoria As System.Windows.Forms.Label
    Friend WithEvents lk_Kategoria As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Status As System.Windows.Forms.Label
    Friend WithEvents lk_Status As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Rezerwacja As System.Windows.Forms.Label
    Friend WithEvents lk_Rezerwacja As System.Windows.Forms.LinkLabel
    Friend WithEvents PanelF8 As System.Windows.Forms.Panel
    Friend WithEvents bt_F8_Czysc As System.Windows.Forms.Button
    Friend WithEvents bt_F8_Zamknij As System.Windows.Forms.Button
    Friend WithEvents bt_F8_OK As System.Windows.Forms.Button
    Friend WithEvents tx_F8 As System.Windows.Forms.TextBox
    Friend WithEvents lb_Wybierz As System.Windows.Forms.Label
    Friend WithEvents PanelDown As System.Windows.Forms.Panel
    Friend WithEvents lk_ZaznaczDok As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_Odswiez As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_Anuluj As System.Windows.Forms.Button
    Friend WithEvents bt_Ok As System.Windows.Forms.Button
    Friend WithEvents PanelDok As System.Windows.Forms.Panel
    Friend WithEvents dgv_dok As System.Windows.Forms.DataGridView
    Friend WithEvents CMnu_Zaznacz As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ZaznaczWszystkieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OdznaczWszystkieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OdwrocZaznacznieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WybierzZaznaczoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lb_IloscDok As Label
    Friend WithEvents ToolTip1 As ToolTip
End Class
