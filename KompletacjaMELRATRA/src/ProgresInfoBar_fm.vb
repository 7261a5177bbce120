''' <summary>
''' Okienko postępu dla ProgresInfoBar. InitializeComponent woła ProgresInfoBar, więc konstruktor
''' go nie woła. Okno otwiera się w punkcie StartPoint.
''' </summary>
Public Class ProgresInfoBar_fm
    Inherits Form

    Friend pg_info As ProgressBar
    Friend lb_info As Label
    Public StartPoint As Point

    Public Sub InitializeComponent()
        pg_info = New ProgressBar With {.Location = New Point(12, 12), .Size = New Size(376, 20)}
        lb_info = New Label With {.Location = New Point(12, 40), .AutoSize = True}
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(400, 64)
        Controls.AddRange(New Control() {pg_info, lb_info})
    End Sub

    Private Sub ProgresInfoBar_fm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Location = StartPoint
    End Sub
End Class
