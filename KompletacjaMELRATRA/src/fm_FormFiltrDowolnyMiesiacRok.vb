''' <summary>
''' Okno wyboru miesiąca z rokiem (InitForm(True)) albo samego roku (InitForm(False)) dla GT_WyborDaty.
''' </summary>
Public Class fm_FormFiltrDowolnyMiesiacRok
    Inherits Form

    Public WybranyMiesiac As Date
    Public CzyOK As Boolean = False
    ''' <summary>
    ''' Set by InitForm. It decides whether the OK button and NazwaLink use the month or only the
    ''' year.
    ''' </summary>
    Private LWyborMiesiaca As Boolean = True
    Friend ReadOnly cb_Miesiac As New ComboBox With {.Location = New Point(12, 12), .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend ReadOnly nm_Rok As New NumericUpDown With {.Location = New Point(140, 12), .Width = 70, .Minimum = 1900, .Maximum = 2199}
    Friend ReadOnly bt_Ok As New Button With {.Text = "OK", .Location = New Point(12, 44)}
    Friend ReadOnly bt_Anuluj As New Button With {.Text = "Anuluj", .Location = New Point(100, 44), .DialogResult = DialogResult.Cancel}

    Public Sub InitForm(WyborMiesiaca As Boolean)
        LWyborMiesiaca = WyborMiesiaca
        Text = If(WyborMiesiaca, "Wybierz miesiąc", "Wybierz rok")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(230, 80)
        ' An unset WybranyMiesiac (the Date default) becomes today. Set it before InitForm to
        ' preselect a month.
        If WybranyMiesiac < #1/1/1900# Then WybranyMiesiac = Today
        ' Month names come from the current culture in order, so SelectedIndex + 1 is the month
        ' number.
        For m As Integer = 1 To 12
            cb_Miesiac.Items.Add(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(m))
        Next
        cb_Miesiac.SelectedIndex = WybranyMiesiac.Month - 1
        cb_Miesiac.Visible = WyborMiesiaca
        nm_Rok.Value = WybranyMiesiac.Year
        Controls.AddRange(New Control() {cb_Miesiac, nm_Rok, bt_Ok, bt_Anuluj})
        AcceptButton = bt_Ok : CancelButton = bt_Anuluj
        AddHandler bt_Ok.Click, AddressOf bt_Ok_Click
    End Sub

    Private Sub bt_Ok_Click(sender As Object, e As EventArgs)
        ' In year mode the month is 1, so the result is always day 1 of the chosen month or of
        ' January.
        WybranyMiesiac = New Date(CInt(nm_Rok.Value), If(LWyborMiesiaca, cb_Miesiac.SelectedIndex + 1, 1), 1)
        CzyOK = True
        ' CzyOK becomes True only here. Anuluj or closing the window leaves it False.
        Close()
    End Sub

    ''' <summary>Tekst dla linku GT_WyborDaty, jak w ZmienOkresWyswietlany.</summary>
    Public ReadOnly Property NazwaLink As String
        Get
            ' The month name is read back from the combo box, so it matches the current culture.
            If LWyborMiesiaca Then Return cb_Miesiac.Items(WybranyMiesiac.Month - 1) & " " & WybranyMiesiac.Year.ToString
            Return "Rok: " & WybranyMiesiac.Year.ToString
        End Get
    End Property
End Class
