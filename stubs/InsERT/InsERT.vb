' Zastępstwo (plain stand-in) biblioteki automatyzacji ERP (Sfera, Imports InsERT): programu ERP nie
' odtwarzamy. Są tylko składowe wołane przez GT_SferaGT. Uruchom i Zaloguj szukają operatora
' w dbo.pd_Uzytkownik na podanym serwerze i w bazie; brak operatora = Nothing albo wyjątek.
Imports System.Data.SqlClient

Namespace InsERT

    Public Enum ProduktEnum
        gtaProduktSubiekt = 1
        gtaProduktRewizor = 2
        gtaProduktGratyfikant = 3
        gtaProduktGestor = 4
    End Enum

    Public Enum AutentykacjaEnum
        gtaAutentykacjaWindows = 0
        gtaAutentykacjaMieszana = 1
    End Enum

    ''' <summary>
    ''' These manager classes are empty here, whereas the library's managers provide methods for
    ''' loading and creating records.
    ''' </summary>
    Public Class KontrahenciManager
    End Class
    Public Class TowaryManager
    End Class
    Public Class SuDokumentyManager
    End Class
    Public Class FinManager
    End Class
    Public Class WyciagiBankoweManager
    End Class
    Public Class DkrManager
    End Class

    Public Class Okno
        Public Property Widoczne As Boolean = True
        Public Sub Aktywuj()
            Widoczne = True
        End Sub
    End Class

    ''' <summary>Wspólna część modułów: okno, operator, magazyn i menedżery.</summary>
    Public Class Modul
        Public ReadOnly Property Okno As New Okno
        Public ReadOnly Property IdentyfikatorProcesu As Integer = Process.GetCurrentProcess().Id
        Public Property OperatorId As Integer
        Public Property MagazynId As Integer
        Public ReadOnly Property KontrahenciManager As New KontrahenciManager
        Public ReadOnly Property TowaryManager As New TowaryManager
        Public ReadOnly Property SuDokumentyManager As New SuDokumentyManager
        Public ReadOnly Property FinManager As New FinManager
        Public ReadOnly Property WyciagiBankoweManager As New WyciagiBankoweManager
        Public ReadOnly Property DkrManager As New DkrManager

        Public Sub Zakoncz()
            Okno.Widoczne = False
        End Sub

        ''' <summary>Id operatora z pd_Uzytkownik spełniającego warunek, albo -1.</summary>
        Friend Shared Function ZnajdzOperatora(ByVal Serwer As String, ByVal Baza As String, ByVal Login As String, ByVal Haslo As String, ByVal Warunek As String, ByVal [Operator] As Object, ByVal OperatorHaslo As String) As Integer
            Using con As New SqlConnection("server=" & Serwer & ";uid=" & Login & ";pwd=" & Haslo & ";database=" & Baza)
                con.Open()
                Using cmd As New SqlCommand("SELECT uz_Id FROM dbo.pd_Uzytkownik WHERE " & Warunek & " AND uz_Haslo=@haslo", con)
                    cmd.Parameters.AddWithValue("@operator", [Operator])
                    cmd.Parameters.AddWithValue("@haslo", OperatorHaslo)
                    Dim wynik As Object = cmd.ExecuteScalar()
                    Return If(wynik Is Nothing OrElse IsDBNull(wynik), -1, CInt(wynik))
                End Using
            End Using
        End Function
    End Class

    Public Class Subiekt
        Inherits Modul
    End Class
    Public Class Rewizor
        Inherits Modul
    End Class
    Public Class Gratyfikant
        Inherits Modul
    End Class
    Public Class Gestor
        Inherits Modul
    End Class

    Public Class Navireo
        Inherits Modul
        Public Sub Zaloguj(ByVal Serwer As String, ByVal Autentykacja As AutentykacjaEnum, ByVal Uzytkownik As String, ByVal UzytkownikHaslo As String, ByVal Baza As String,
                           ByVal Rezerwa1 As String, ByVal Rezerwa2 As String, ByVal AutentykacjaOperatora As AutentykacjaEnum, ByVal IdOperatora As Integer, ByVal OperatorHaslo As String)
            OperatorId = ZnajdzOperatora(Serwer, Baza, Uzytkownik, UzytkownikHaslo, "uz_Id=@operator", IdOperatora, OperatorHaslo)
            If OperatorId < 0 Then Throw New Exception("Nieprawidłowy operator lub hasło")
        End Sub
    End Class

    Public Class GT
        Public Property Produkt As ProduktEnum
        Public Property Serwer As String
        Public Property Baza As String
        Public Property [Operator] As String
        Public Property OperatorHaslo As String
        Public Property Autentykacja As AutentykacjaEnum
        Public Property Uzytkownik As String
        Public Property UzytkownikHaslo As String

        ''' <summary>Moduł wybranego produktu z zalogowanym operatorem albo Nothing.</summary>
        Public Function Uruchom(ByVal Tryb As Integer, ByVal Flagi As Integer) As Object
            ' Tryb, Flagi and the Autentykacja setting are ignored, so this always connects with
            ' the SQL login in Uzytkownik and UzytkownikHaslo and matches the operator by surname
            ' and first name; the library also supports Windows authentication, as
            ' AutentykacjaEnum shows.
            Dim Id As Integer = Modul.ZnajdzOperatora(Serwer, Baza, Uzytkownik, UzytkownikHaslo, "LTRIM(RTRIM(uz_Nazwisko+' '+uz_Imie))=@operator", [Operator], OperatorHaslo)
            If Id < 0 Then Return Nothing
            Dim m As Modul
            Select Case Produkt
                Case ProduktEnum.gtaProduktRewizor : m = New Rewizor
                Case ProduktEnum.gtaProduktGratyfikant : m = New Gratyfikant
                Case ProduktEnum.gtaProduktGestor : m = New Gestor
                Case Else : m = New Subiekt
            End Select
            m.OperatorId = Id
            Return m
        End Function
    End Class

End Namespace
