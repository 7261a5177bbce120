''' <summary>
''' Settings form that copies the stored options from Form1.konf into two ComboMenuBox selectors and
''' seven check boxes on load, and copies them back on save. Saving first requires a default
''' document, then assigns every field and calls WriteConfig before closing; cancelling closes
''' without touching Form1.konf.
''' </summary>
Public Class fm_Konfiguracja


    Private ReadOnly cmbMDomyslnyDok As New ComboMenuBox()
    Private ReadOnly cmbMMagazynSurowcow As New ComboMenuBox()

    Private Sub fm_Konfiguracja_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If (cmbMDomyslnyDok.Init(lk_DomyslnyDokument, False, "", False, "(brak)", False)) Then
            cmbMDomyslnyDok.Dodaj(New String() {"FS - Faktura Sprzedaży", "PA - Paragon", "PAi - Paragon Imienny", "WZ - Wydanie z Magazynu", "WZv - Wydanie z Magazynu (z VAT)"}, 1, -2)
            ' VInt1 is stored one lower than the option ID, so VInt1 = 3 selects ID 4, and any
            ' negative value falls back to ID 1.
            cmbMDomyslnyDok.WybierzOpcjeID(If(Form1.konf.VInt1 < 0, 1, Form1.konf.VInt1 + 1))
        Else
            blad("Błąd inicjalizacji komponentów domyślnego dokumentu", Nothing, Nothing, Nothing)
        End If

        If (cmbMMagazynSurowcow.Init(lk_MagazynSurowcow, False, "", True, "Taki sam jak magazyn realizacji", False)) Then
            cmbMMagazynSurowcow.Dodaj(Form1.DTMagazyny, "mag_id", "mag_nazwa", Form1.konf.VInt2, "mag_symbol")
            ' A negative VInt2 means no warehouse is stored, so the "Taki sam jak magazyn
            ' realizacji" option is selected.
            If (Form1.konf.VInt2 < 0) Then
                cmbMMagazynSurowcow.WybierzBrak()
            Else
                cmbMMagazynSurowcow.WybierzOpcjeID(Form1.konf.VInt2)
            End If
        Else
            blad("Błąd inicjalizacji komponentów magazynu składników", Nothing, Nothing, Nothing)
        End If

        ch_PominRezerwacja.Checked = Form1.konf.VBool1
        ch_tylko_kompletuj.Checked = Form1.konf.VBool2
        ch_PominKompletyBezSkladnikow.Checked = Form1.konf.VBool3
        ch_KompletujSkadnikiKomplety.Checked = Form1.konf.VBool4
        ch_TworzDokumentyAutomat.Checked = Form1.konf.VBool5
        ch_Kategoria.Checked = Form1.konf.VBool6
        ch_Podtytul.Checked = Form1.konf.VBool7
    End Sub

    Private Sub bt_Zapisz_Click(sender As Object, e As EventArgs) Handles bt_Zapisz.Click
        ' Option IDs below 1 count as no selection, so a tooltip is shown and nothing is saved.
        If (cmbMDomyslnyDok.WybraneId < 1) Then
            TipShowUni(lk_DomyslnyDokument, ToolTip1, "Wybierz wartość", True, 1.5D)
            Exit Sub
        End If

        ' Undoes the +1 from loading, so selected ID 4 is stored as 3.
        Form1.konf.VInt1 = cmbMDomyslnyDok.WybraneId - 1
        ' Stored with no offset, unlike VInt1; on the next load any negative value selects the
        ' no-warehouse option.
        Form1.konf.VInt2 = cmbMMagazynSurowcow.WybraneId
        Form1.konf.VBool1 = ch_PominRezerwacja.Checked
        Form1.konf.VBool2 = ch_tylko_kompletuj.Checked
        Form1.konf.VBool3 = ch_PominKompletyBezSkladnikow.Checked
        Form1.konf.VBool4 = ch_KompletujSkadnikiKomplety.Checked
        Form1.konf.VBool5 = ch_TworzDokumentyAutomat.Checked
        Form1.konf.VBool6 = ch_Kategoria.Checked
        Form1.konf.VBool7 = ch_Podtytul.Checked
        ' Called only after every field is assigned, so the written configuration matches this
        ' form.
        Form1.konf.WriteConfig(Nothing, Nothing)

        Me.Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        Me.Close()
    End Sub
 
End Class
