' Shows a log window whose rich text box collects messages from a long-running operation, with an
' abort button and a status strip. Callers add plain text through DodajTekst, or lightly tagged
' text through DodajTekstRTF. DodajTekstRTF splits the string at its tags and passes each run,
' with the bold, italic and color state in force, to DodajTxtRtf. After each addition the box is
' scrolled to its end and Application.DoEvents is called, so the window repaints and handles
' clicks between calls. PokazPrzyciski switches the window to its finished state, and InitOK turns
' True once the Shown event has run.
Imports System.Runtime.InteropServices

Friend Class LogResult_fm
    ''' <summary>
    ''' Set to True only by the abort button; nothing in this class reads or clears it, so once set
    ''' it stays set for the life of the form.
    ''' </summary>
    Public Przerwij As Boolean = False
    Public InitOK As Boolean = False
    ''' <summary>
    ''' WM_VSCROLL sent with SB_BOTTOM as wParam asks the control to scroll to its last line.
    ''' </summary>
    Private Const WM_VSCROLL As Integer = &H115
    Private Const SB_BOTTOM As Integer = 7

    Private Sub bt_zamknij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zamknij.Click
        Me.Close()
    End Sub

    Private Sub bt_przerwij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_przerwij.Click
        Przerwij = True
    End Sub

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function SendMessage(ByVal hWnd As System.IntPtr, ByVal wMsg As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Sends the scroll message straight to the box's window handle. The call is skipped when the
    ''' runtime reports a Unix platform, where user32.dll is not present.
    ''' </summary>
    Public Shared Sub ScrollToBottom(ByVal tb As System.Windows.Forms.RichTextBox)
        'check it's not a unix system
        If Not System.Environment.OSVersion.Platform = PlatformID.Unix Then
            'scroll the textbox
            LogResult_fm.SendMessage(tb.Handle, WM_VSCROLL, New System.IntPtr(LogResult_fm.SB_BOTTOM), System.IntPtr.Zero)
        End If
    End Sub
    ''' <summary>
    ''' Setting TopMost to True and then back to False raises the window above the others without
    ''' leaving it pinned on top.
    ''' </summary>
    Public Sub BringLogToFront()
        Me.TopMost = True
        Me.BringToFront()
        Me.Refresh()
        Me.TopMost = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Adds one run of text and formats only that run. The range from the old TextLength to the new
    ''' one is selected and given the color and a font with the current family and size plus the
    ''' requested style. The selection is then collapsed, so later additions are not caught in it.
    ''' </summary>
    Private Sub DodajTxtRtf(ByVal sTekst As String, ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal txColor As System.Drawing.Color)
        Dim FontStyle As System.Drawing.FontStyle = FontStyle.Regular
        ' Bold and Italic are separate flag bits, and each is added at most once, so + gives the
        ' same result as Or.
        If bBold Then FontStyle = FontStyle + System.Drawing.FontStyle.Bold
        If bItalic Then FontStyle = FontStyle + System.Drawing.FontStyle.Italic
        Dim iStartPosition, iStopPosition As Integer
        iStartPosition = tx_Opis.TextLength
        tx_Opis.AppendText(sTekst)
        iStopPosition = tx_Opis.TextLength
        tx_Opis.Select(iStartPosition, iStopPosition - iStartPosition)
        tx_Opis.SelectionColor = txColor
        tx_Opis.SelectionFont = New System.Drawing.Font(tx_Opis.SelectionFont.FontFamily, tx_Opis.SelectionFont.Size, FontStyle)
        tx_Opis.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' Tags are matched without regard to case: &lt;B&gt;, &lt;I&gt;, &lt;R&gt; (red) and &lt;G&gt;
    ''' (green) with their closing forms, plus &lt;cr&gt; for a line break. Text before a tag is
    ''' flushed with the state in force before that tag, and unknown tags stay in as literal text.
    ''' States do not nest: &lt;/R&gt; or &lt;/G&gt; always resets to ControlText. For example,
    ''' "a&lt;B&gt;bc&lt;/B&gt;" adds "a" in regular type, "bc" in bold, and then an empty final
    ''' run.
    ''' </summary>
    Public Sub DodajTekstRTF(ByVal Opis As String, ToFront As Boolean)
        Dim nStart As Integer = 0
        Dim nEnd As Integer
        Dim nBegin As Integer = 0
        Dim nFmtEnd As Integer
        ' Holds the default Color value until a color tag sets it.
        Dim txColor As System.Drawing.Color
        Dim bBold As Boolean = False
        Dim bItalic As Boolean = False

        Opis = Opis.Replace("<cr>", Environment.NewLine)
        nEnd = Opis.Length
        While nStart < nEnd
            ' The length check keeps a "<" that is the last character as ordinary text.
            If Opis.Substring(nStart, 1) = "<" AndAlso Opis.Length > nStart + 1 Then
                nFmtEnd = Opis.IndexOf(">", nStart + 1)
                ' IndexOf returns -1 when no ">" follows, so an unclosed "<" also stays as text.
                If nFmtEnd > 0 Then
                    Dim sFmt As String = Opis.Substring(nStart, nFmtEnd - nStart + 1)
                    If sFmt.ToUpper = "<B>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        ' nStart is moved onto the tag's ">", and the shared increment below steps
                        ' past it; nBegin marks where the next run of text starts. For "<B>" at
                        ' index 1, nStart becomes 3 and nBegin becomes 4.
                        nStart = nStart + 2
                        nBegin = nStart + 1
                        bBold = True
                    End If
                    If sFmt.ToUpper = "</B>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 3
                        nBegin = nStart + 1
                        bBold = False
                    End If
                    If sFmt.ToUpper = "<I>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 2
                        nBegin = nStart + 1
                        bItalic = True
                    End If
                    If sFmt.ToUpper = "</I>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 3
                        nBegin = nStart + 1
                        bItalic = False
                    End If
                    If sFmt.ToUpper = "<R>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 2
                        nBegin = nStart + 1
                        txColor = System.Drawing.Color.Red
                    End If
                    If sFmt.ToUpper = "</R>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 3
                        nBegin = nStart + 1
                        txColor = System.Drawing.Color.FromArgb(System.Drawing.SystemColors.ControlText.ToArgb)
                    End If
                    If sFmt.ToUpper = "<G>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 2
                        nBegin = nStart + 1
                        txColor = System.Drawing.Color.Green
                    End If
                    If sFmt.ToUpper = "</G>" Then
                        If nStart - nBegin > 0 Then
                            DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
                        End If
                        nStart = nStart + 3
                        nBegin = nStart + 1
                        txColor = System.Drawing.Color.FromArgb(System.Drawing.SystemColors.ControlText.ToArgb)
                    End If
                End If
            End If
            nStart = nStart + 1
            ' At the end of the string the remaining run is flushed; after a trailing tag, nBegin
            ' equals nStart, so an empty string is added.
            If nStart >= nEnd Then
                DodajTxtRtf(Opis.Substring(nBegin, nStart - nBegin), bBold, bItalic, txColor)
            End If
        End While
        ScrollToBottom(tx_Opis)
        tx_Opis.Refresh()
        ' With ToFront, the window is made topmost and raised, then released after DoEvents, in
        ' the same way as BringLogToFront.
        If ToFront Then
            Me.TopMost = True
            Me.BringToFront()
        End If
        Me.Refresh()
        If ToFront Then
            System.Windows.Forms.Application.DoEvents()
            Me.TopMost = False
        End If
        ' Lets pending messages run, so the new text is painted and clicks such as the abort
        ' button are handled before control returns to the caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Scrolls and brings the window forward in the same way as DodajTekstRTF, but adds the text as
    ''' it is, with no tag parsing and no formatting.
    ''' </summary>
    Public Sub DodajTekst(ByVal Opis As String, ToFront As Boolean)
        tx_Opis.AppendText(Opis)
        ScrollToBottom(tx_Opis)
        tx_Opis.Refresh()
        If ToFront Then
            Me.TopMost = True
            Me.BringToFront()
        End If
        Me.Refresh()
        If ToFront Then
            System.Windows.Forms.Application.DoEvents()
            Me.TopMost = False
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Shows a one-line status in the status strip and repaints the strip at once.
    ''' </summary>
    Public Sub DodajInfoStatus(ByVal Opis As String)
        ss_lbStatus.Text = Opis
        SS1.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Puts the window in its finished state. The close button and title-bar close box are shown,
    ''' the abort button is hidden, and the progress bar is filled and hidden. The window is then
    ''' brought forward with the focus on the close button.
    ''' </summary>
    Public Sub PokazPrzyciski()
        Me.bt_zamknij.Visible = True
        Me.ControlBox = True 'X do zamykania okienka
        Me.bt_przerwij.Visible = False
        Me.ss_pg1.Value = 100
        Me.ss_pg1.Visible = False
        Me.Refresh()
        Me.TopMost = True
        Me.BringToFront()
        System.Windows.Forms.Application.DoEvents()
        Me.TopMost = False
        System.Windows.Forms.Application.DoEvents()
        Me.bt_zamknij.Focus()
        System.Windows.Forms.Application.DoEvents()
        Me.BringToFront()
        Me.Focus()
    End Sub

    Private Sub result_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A space is added only when text was already put in the box before the form was shown.
        If tx_Opis.Text.Length > 0 Then tx_Opis.AppendText(" ")
        Me.TopMost = True
        Me.Activate()
        Me.BringToFront()
        Application.DoEvents()
        Me.TopMost = False
        Application.DoEvents()
        ' Marks that the Shown handler has finished and the window is on screen.
        InitOK = True
    End Sub
    Private Sub KopiujDoSchowkaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KopiujDoSchowkaToolStripMenuItem.Click
        ' Clipboard.SetText throws on an empty string, so the copy is skipped when the box is
        ' empty.
        If tx_Opis.TextLength > 0 Then Clipboard.SetText(tx_Opis.Text)
    End Sub
End Class
