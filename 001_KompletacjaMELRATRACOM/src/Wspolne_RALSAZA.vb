Option Explicit On

Imports System.Data.SqlClient

Partial Public Class Wspolne_RALSAZA

    ''' <summary>
    ''' Lookup of document type to group, indexed by the document type value.
    ''' </summary>
    Public Shared relacja_dok_typ_fl_grupy() As Short =
    {
      -1,
      10, 4,
      10, 4,
      11, 5,
      -1,
      -1,
      12, 13,
      12, 13,
      12, 7,
       9, 8,
      -1,
      -1,
      -1,
      -1,
       6
    }

    Public Shared Function NewLine() As String
        Return System.Environment.NewLine
    End Function


    Public Shared Function blad(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing,
                                Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing) As String

        Dim errorMessage As String = ""
        Dim show_err_msg As Boolean = True
        ' With Nothing as the text, no box is shown and an empty string is returned.
        If opis_par IsNot Nothing Then
            ' A leading "~" is dropped and show_err_msg goes to blad_opis as False; a lone "~"
            ' stays as the text.
            If opis_par.Length > 1 And Left(opis_par, 1) = "~" Then
                opis_par = opis_par.Substring(1)
                show_err_msg = False
            End If

            errorMessage = blad_opis(opis_par, ex, mycon, db, show_err_msg)

            MsgBox(errorMessage, MsgBoxStyle.Critical, "Numery Licencji dla GET IT".Replace("_", " ").Trim())

        End If
        Return errorMessage
    End Function


    Public Shared Sub info(ByVal opis_par As String)
        MsgBox(opis_par, MsgBoxStyle.Information, "Numery Licencji dla GET IT".Replace("_", " ").Trim())
    End Sub


End Class
