Partial Class LogResult_fm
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
    Public Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SS1 = New System.Windows.Forms.StatusStrip()
        Me.ss_lbStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ss_pg1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.bt_zamknij = New System.Windows.Forms.Button()
        Me.tx_Opis = New System.Windows.Forms.RichTextBox()
        Me.bt_przerwij = New System.Windows.Forms.Button()
        Me.Result_Context_Menu_Strip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.KopiujDoSchowkaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SS1.SuspendLayout()
        Me.Result_Context_Menu_Strip.SuspendLayout()
        Me.SuspendLayout()
        '
        'SS1
        '
        Me.SS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ss_lbStatus, Me.ss_pg1})
        Me.SS1.Location = New System.Drawing.Point(0, 271)
        Me.SS1.Name = "SS1"
        Me.SS1.Size = New System.Drawing.Size(992, 22)
        Me.SS1.TabIndex = 3
        Me.SS1.Text = "StatusStrip1"
        '
        'ss_lbStatus
        '
        Me.ss_lbStatus.Name = "ss_lbStatus"
        Me.ss_lbStatus.Size = New System.Drawing.Size(64, 17)
        Me.ss_lbStatus.Text = "Informacja"
        Me.ss_lbStatus.Visible = False
        '
        'ss_pg1
        '
        Me.ss_pg1.Name = "ss_pg1"
        Me.ss_pg1.Size = New System.Drawing.Size(312, 16)
        Me.ss_pg1.Visible = False
        '
        'bt_zamknij
        '
        Me.bt_zamknij.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.bt_zamknij.Location = New System.Drawing.Point(450, 236)
        Me.bt_zamknij.Name = "bt_zamknij"
        Me.bt_zamknij.Size = New System.Drawing.Size(75, 23)
        Me.bt_zamknij.TabIndex = 0
        Me.bt_zamknij.Text = "&Zamknij"
        Me.bt_zamknij.UseVisualStyleBackColor = True
        Me.bt_zamknij.Visible = False
        '
        'tx_Opis
        '
        Me.tx_Opis.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_Opis.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_Opis.HideSelection = False
        Me.tx_Opis.Location = New System.Drawing.Point(1, 1)
        Me.tx_Opis.Multiline = True
        Me.tx_Opis.Name = "tx_Opis"
        Me.tx_Opis.ReadOnly = True
        Me.tx_Opis.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.tx_Opis.Size = New System.Drawing.Size(989, 218)
        Me.tx_Opis.TabIndex = 1
        Me.tx_Opis.ContextMenuStrip = Me.Result_Context_Menu_Strip
        '
        'bt_przerwij
        '
        Me.bt_przerwij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_przerwij.BackColor = System.Drawing.Color.LightPink
        Me.bt_przerwij.Location = New System.Drawing.Point(858, 230)
        Me.bt_przerwij.Name = "bt_przerwij"
        Me.bt_przerwij.Size = New System.Drawing.Size(86, 34)
        Me.bt_przerwij.TabIndex = 2
        Me.bt_przerwij.Text = "&Przerwij"
        Me.bt_przerwij.UseVisualStyleBackColor = False
        Me.bt_przerwij.Visible = False
        '
        'Result_Context_Menu_Strip
        '
        Me.Result_Context_Menu_Strip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KopiujDoSchowkaToolStripMenuItem})
        Me.Result_Context_Menu_Strip.Name = "Result_Context_Menu_Strip"
        Me.Result_Context_Menu_Strip.Size = New System.Drawing.Size(175, 26)
        '
        'KopiujDoSchowkaToolStripMenuItem
        '
        Me.KopiujDoSchowkaToolStripMenuItem.Name = "KopiujDoSchowkaToolStripMenuItem"
        Me.KopiujDoSchowkaToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.KopiujDoSchowkaToolStripMenuItem.Text = "&Kopiuj do schowka"
        '
        'result
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(992, 293)
        Me.Controls.Add(Me.bt_przerwij)
        Me.Controls.Add(Me.tx_Opis)
        Me.Controls.Add(Me.bt_zamknij)
        Me.Controls.Add(Me.SS1)
        Me.MinimumSize = New System.Drawing.Size(800, 200)
        Me.Name = "result"
        Me.ShowIcon = False
        Me.Text = "Log Operacji"
        Me.SS1.ResumeLayout(False)
        Me.SS1.PerformLayout()
        Me.Result_Context_Menu_Strip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents SS1 As StatusStrip
    Friend WithEvents ss_lbStatus As ToolStripStatusLabel
    Friend WithEvents ss_pg1 As ToolStripProgressBar
    Friend WithEvents bt_zamknij As Button
    Friend WithEvents tx_Opis As RichTextBox
    Friend WithEvents bt_przerwij As Button
    Friend WithEvents Result_Context_Menu_Strip As ContextMenuStrip
    Friend WithEvents KopiujDoSchowkaToolStripMenuItem As ToolStripMenuItem
End Class
