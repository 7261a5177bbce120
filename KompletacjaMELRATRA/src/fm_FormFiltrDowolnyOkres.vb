''' <summary>
''' Okno wyboru dowolnego dnia (TylkoWyborDnia) albo okresu od-do dla GT_WyborDaty.
''' </summary>
Public Class fm_FormFiltrDowolnyOkres
    Inherits Form

    Public DataOd As Date
    Public DataDo As Date
    Public TylkoWyborDnia As Boolean = False
    Public CzyOK As Boolean = False
    Friend ReadOnly dt_Od As New DateTimePicker With {.Location = New Point(12, 12), .Format = DateTimePickerFormat.Short}
    Friend ReadOnly dt_Do As New DateTimePicker With {.Location = New Point(12, 40), .Format = DateTimePickerFormat.Short}
    Friend ReadOnly bt_Ok As New Button With {.Text = "OK", .Location = New Point(12, 72)}
    Friend ReadOnly bt_Anuluj As New Button With {.Text = "Anuluj", .Location = New Point(100, 72), .DialogResult = DialogResult.Cancel}

    Public Sub InitForm()
        Text = If(TylkoWyborDnia, "Wybierz dzień", "Wybierz okres")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(230, 108)
        ' Dates before 1900, including an unset Date, are replaced: DataOd by today, and DataDo by
        ' the start date.
        dt_Od.Value = If(DataOd < #1/1/1900#, Today, DataOd)
        dt_Do.Value = If(DataDo < #1/1/1900#, dt_Od.Value, DataDo)
        dt_Do.Visible = Not TylkoWyborDnia
        Controls.AddRange(New Control() {dt_Od, dt_Do, bt_Ok, bt_Anuluj})
        AcceptButton = bt_Ok : CancelButton = bt_Anuluj
        AddHandler bt_Ok.Click, AddressOf bt_Ok_Click
    End Sub

    Private Sub bt_Ok_Click(sender As Object, e As EventArgs)
        ' .Date drops the time of day, so both ends are midnight values.
        DataOd = dt_Od.Value.Date
        ' In single-day mode DataDo equals DataOd, so callers can treat the day as a one-day
        ' period.
        DataDo = If(TylkoWyborDnia, DataOd, dt_Do.Value.Date)
        CzyOK = True
        Close()
    End Sub

    ''' <summary>Tekst dla linku GT_WyborDaty, jak w ZmienOkresWyswietlany.</summary>
    Public ReadOnly Property NazwaLink As String
        Get
            ' Both forms use dt2str with Dt2StrPolska. A period is joined with " - ".
            If TylkoWyborDnia Then Return dt2str(DataOd, Daty2StrEnum.Dt2StrPolska)
            Return dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska)
        End Get
    End Property
End Class
