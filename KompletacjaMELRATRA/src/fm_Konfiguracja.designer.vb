<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_Konfiguracja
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_Konfiguracja))
        Me.lb_DomyslnyDokument = New System.Windows.Forms.Label()
        Me.ch_PominRezerwacja = New System.Windows.Forms.CheckBox()
        Me.ch_tylko_kompletuj = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ch_PominKompletyBezSkladnikow = New System.Windows.Forms.CheckBox()
        Me.ch_KompletujSkadnikiKomplety = New System.Windows.Forms.CheckBox()
        Me.ch_TworzDokumentyAutomat = New System.Windows.Forms.CheckBox()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        Me.bt_Zapisz = New System.Windows.Forms.Button()
        Me.ch_Kategoria = New System.Windows.Forms.CheckBox()
        Me.ch_Podtytul = New System.Windows.Forms.CheckBox()
        Me.lk_DomyslnyDokument = New System.Windows.Forms.LinkLabel()
        Me.lk_MagazynSurowcow = New System.Windows.Forms.LinkLabel()
        Me.lb_MagazynSurowcow = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lb_DomyslnyDokument
        '
        Me.lb_DomyslnyDokument.AutoSize = True
        Me.lb_DomyslnyDokument.Location = New System.Drawing.Point(11, 199)
        Me.lb_DomyslnyDokument.Name = "lb_DomyslnyDokument"
        Me.lb_DomyslnyDokument.Size = New System.Drawing.Size(148, 13)
        Me.lb_DomyslnyDokument.TabIndex = 8
        Me.lb_DomyslnyDokument.Text = "Domyślny dokument realizacji:"
        '
        'ch_PominRezerwacja
        '
        Me.ch_PominRezerwacja.AutoSize = True
        Me.ch_PominRezerwacja.Location = New System.Drawing.Point(15, 60)
        Me.ch_PominRezerwacja.Name = "ch_PominRezerwacja"
        Me.ch_PominRezerwacja.Size = New System.Drawing.Size(152, 17)
        Me.ch_PominRezerwacja.TabIndex = 2
        Me.ch_PominRezerwacja.Text = "Pomiń &rezerwację towarów"
        Me.ch_PominRezerwacja.UseVisualStyleBackColor = True
        '
        'ch_tylko_kompletuj
        '
        Me.ch_tylko_kompletuj.AutoSize = True
        Me.ch_tylko_kompletuj.Location = New System.Drawing.Point(15, 37)
        Me.ch_tylko_kompletuj.Name = "ch_tylko_kompletuj"
        Me.ch_tylko_kompletuj.Size = New System.Drawing.Size(282, 17)
        Me.ch_tylko_kompletuj.TabIndex = 1
        Me.ch_tylko_kompletuj.Text = "Tylko kompletuj towary bez zmiany statusu dokumentu"
        Me.ch_tylko_kompletuj.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(156, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Domyślne ustawienia programu:"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'ch_PominKompletyBezSkladnikow
        '
        Me.ch_PominKompletyBezSkladnikow.AutoSize = True
        Me.ch_PominKompletyBezSkladnikow.Location = New System.Drawing.Point(15, 83)
        Me.ch_PominKompletyBezSkladnikow.Name = "ch_PominKompletyBezSkladnikow"
        Me.ch_PominKompletyBezSkladnikow.Size = New System.Drawing.Size(247, 17)
        Me.ch_PominKompletyBezSkladnikow.TabIndex = 3
        Me.ch_PominKompletyBezSkladnikow.Text = "Pomiń kompletację &kompletów bez składników"
        Me.ch_PominKompletyBezSkladnikow.UseVisualStyleBackColor = True
        '
        'ch_KompletujSkadnikiKomplety
        '
        Me.ch_KompletujSkadnikiKomplety.AutoSize = True
        Me.ch_KompletujSkadnikiKomplety.Location = New System.Drawing.Point(15, 106)
        Me.ch_KompletujSkadnikiKomplety.Name = "ch_KompletujSkadnikiKomplety"
        Me.ch_KompletujSkadnikiKomplety.Size = New System.Drawing.Size(261, 17)
        Me.ch_KompletujSkadnikiKomplety.TabIndex = 4
        Me.ch_KompletujSkadnikiKomplety.Text = "Kompletuj równieć komplety, które są składnikami"
        Me.ch_KompletujSkadnikiKomplety.UseVisualStyleBackColor = True
        '
        'ch_TworzDokumentyAutomat
        '
        Me.ch_TworzDokumentyAutomat.AutoSize = True
        Me.ch_TworzDokumentyAutomat.Location = New System.Drawing.Point(15, 129)
        Me.ch_TworzDokumentyAutomat.Name = "ch_TworzDokumentyAutomat"
        Me.ch_TworzDokumentyAutomat.Size = New System.Drawing.Size(269, 17)
        Me.ch_TworzDokumentyAutomat.TabIndex = 5
        Me.ch_TworzDokumentyAutomat.Text = "Twórz dokumenty automatycznie (bez wyświetlania)"
        Me.ch_TworzDokumentyAutomat.UseVisualStyleBackColor = True
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.Image = My.Resources.Resources.Log_Out_16x16
        Me.bt_Anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Anuluj.Location = New System.Drawing.Point(506, 256)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(89, 30)
        Me.bt_Anuluj.TabIndex = 13
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'bt_Zapisz
        '
        Me.bt_Zapisz.Image = My.Resources.Resources.Save_16x16
        Me.bt_Zapisz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Zapisz.Location = New System.Drawing.Point(411, 256)
        Me.bt_Zapisz.Name = "bt_Zapisz"
        Me.bt_Zapisz.Size = New System.Drawing.Size(89, 30)
        Me.bt_Zapisz.TabIndex = 12
        Me.bt_Zapisz.Text = "&Zapisz"
        Me.bt_Zapisz.UseVisualStyleBackColor = True
        '
        'ch_Kategoria
        '
        Me.ch_Kategoria.AutoSize = True
        Me.ch_Kategoria.Location = New System.Drawing.Point(14, 152)
        Me.ch_Kategoria.Name = "ch_Kategoria"
        Me.ch_Kategoria.Size = New System.Drawing.Size(237, 17)
        Me.ch_Kategoria.TabIndex = 6
        Me.ch_Kategoria.Text = "Kopiuj kategorię do utworzonego dokumentu"
        Me.ch_Kategoria.UseVisualStyleBackColor = True
        '
        'ch_Podtytul
        '
        Me.ch_Podtytul.AutoSize = True
        Me.ch_Podtytul.Location = New System.Drawing.Point(14, 175)
        Me.ch_Podtytul.Name = "ch_Podtytul"
        Me.ch_Podtytul.Size = New System.Drawing.Size(232, 17)
        Me.ch_Podtytul.TabIndex = 7
        Me.ch_Podtytul.Text = "Kopiuj podtytuł do utworzonego dokumentu"
        Me.ch_Podtytul.UseVisualStyleBackColor = True
        '
        'lk_DomyslnyDokument
        '
        Me.lk_DomyslnyDokument.AutoSize = True
        Me.lk_DomyslnyDokument.LinkColor = System.Drawing.Color.Black
        Me.lk_DomyslnyDokument.Location = New System.Drawing.Point(166, 199)
        Me.lk_DomyslnyDokument.Name = "lk_DomyslnyDokument"
        Me.lk_DomyslnyDokument.Size = New System.Drawing.Size(45, 13)
        Me.lk_DomyslnyDokument.TabIndex = 9
        Me.lk_DomyslnyDokument.TabStop = True
        Me.lk_DomyslnyDokument.Text = "Wybierz"
        '
        'lk_MagazynSurowcow
        '
        Me.lk_MagazynSurowcow.AutoSize = True
        Me.lk_MagazynSurowcow.LinkColor = System.Drawing.Color.Black
        Me.lk_MagazynSurowcow.Location = New System.Drawing.Point(258, 221)
        Me.lk_MagazynSurowcow.Name = "lk_MagazynSurowcow"
        Me.lk_MagazynSurowcow.Size = New System.Drawing.Size(45, 13)
        Me.lk_MagazynSurowcow.TabIndex = 11
        Me.lk_MagazynSurowcow.TabStop = True
        Me.lk_MagazynSurowcow.Text = "Wybierz"
        '
        'lb_MagazynSurowcow
        '
        Me.lb_MagazynSurowcow.AutoSize = True
        Me.lb_MagazynSurowcow.Location = New System.Drawing.Point(11, 221)
        Me.lb_MagazynSurowcow.Name = "lb_MagazynSurowcow"
        Me.lb_MagazynSurowcow.Size = New System.Drawing.Size(241, 13)
        Me.lb_MagazynSurowcow.TabIndex = 10
        Me.lb_MagazynSurowcow.Text = "Magazyn do pobrania składników do kompletacji:"
        '
        'fm_Konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(607, 300)
        Me.Controls.Add(Me.lk_MagazynSurowcow)
        Me.Controls.Add(Me.lb_MagazynSurowcow)
        Me.Controls.Add(Me.lk_DomyslnyDokument)
        Me.Controls.Add(Me.ch_Podtytul)
        Me.Controls.Add(Me.ch_Kategoria)
        Me.Controls.Add(Me.ch_TworzDokumentyAutomat)
        Me.Controls.Add(Me.ch_KompletujSkadnikiKomplety)
        Me.Controls.Add(Me.ch_PominKompletyBezSkladnikow)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ch_PominRezerwacja)
        Me.Controls.Add(Me.ch_tylko_kompletuj)
        Me.Controls.Add(Me.lb_DomyslnyDokument)
        Me.Controls.Add(Me.bt_Anuluj)
        Me.Controls.Add(Me.bt_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fm_Konfiguracja"
        Me.Text = "Konfiguracja programu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bt_Zapisz As System.Windows.Forms.Button
    Friend WithEvents bt_Anuluj As System.Windows.Forms.Button
    Friend WithEvents lb_DomyslnyDokument As Windows.Forms.Label
    Friend WithEvents ch_PominRezerwacja As Windows.Forms.CheckBox
    Friend WithEvents ch_tylko_kompletuj As Windows.Forms.CheckBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents ch_PominKompletyBezSkladnikow As Windows.Forms.CheckBox
    Friend WithEvents ch_KompletujSkadnikiKomplety As Windows.Forms.CheckBox
    Friend WithEvents ch_TworzDokumentyAutomat As Windows.Forms.CheckBox
    Friend WithEvents ch_Kategoria As Windows.Forms.CheckBox
    Friend WithEvents ch_Podtytul As Windows.Forms.CheckBox
    Friend WithEvents lk_DomyslnyDokument As Windows.Forms.LinkLabel
    Friend WithEvents lk_MagazynSurowcow As Windows.Forms.LinkLabel
    Friend WithEvents lb_MagazynSurowcow As Windows.Forms.Label
End Class
