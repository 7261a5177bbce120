''' <summary>
''' Empty class with no members.
''' </summary>
Public Class GT_Login_tmp

End Class
