' Zastępstwo (stand-in) biblioteki COM ADODB: tylko to, czego używają GT_COM i przykład gospodarza.
' Zapytania wykonuje naprawdę przez System.Data.SqlClient na serwerze i bazie z ConnectionString
' (klucze OLE DB, np. Provider, są pomijane).
Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection
        Public Property ConnectionString As String = ""
        Friend SqlConn As Data.SqlClient.SqlConnection

        Public ReadOnly Property State As Integer
            Get
                Return If(SqlConn IsNot Nothing AndAlso SqlConn.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnStr As String = Nothing)
            If ConnStr IsNot Nothing Then ConnectionString = ConnStr
            Dim bld As New Data.Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            bld.Remove("Provider")
            SqlConn = New Data.SqlClient.SqlConnection(bld.ConnectionString)
            SqlConn.Open()
        End Sub

        Public Sub Close()
            If SqlConn IsNot Nothing Then SqlConn.Close()
        End Sub
    End Class

    Public Class Field
        Public Property Value As Object
    End Class

    Public Class Recordset
        Private Tabela As New DataTable

        Public Sub Open(ByVal Zapytanie As String, ByVal Polaczenie As Connection)
            Tabela = New DataTable
            Using da As New Data.SqlClient.SqlDataAdapter(Zapytanie, Polaczenie.SqlConn)
                da.Fill(Tabela)
            End Using
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Tabela.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Nazwa As String) As Field
            Get
                ' This always reads the first row and throws on an empty result. Real ADODB
                ' returns the field of the current record.
                Return New Field With {.Value = Tabela.Rows(0).Item(Nazwa)}
            End Get
        End Property

        Public Sub Close()
            Tabela = Nothing
        End Sub
    End Class

End Namespace
