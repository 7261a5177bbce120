' Przykład w roli programu gospodarza (ERP), który ładuje wtyczkę: otwiera ADODB.Connection (zastępstwo)
' napisem OLE DB, implementuje IZestawienieComDane, zapisuje ścieżkę DLL w rejestrze jak rejestracja
' wtyczki, tworzy KompletacjaMELRATRAClass, wypisuje Nazwa, Opis i Programy i woła Wykonaj.
' Użycie: Gospodarz.exe "Provider=SQLOLEDB;Data Source=...;Initial Catalog=...;User ID=...;Password=..." IDENTYFIKATOR MAGAZYN WERSJA
Public Module Gospodarz

    Public Class DaneGospodarza
        Implements ZestManLib.IZestawienieComDane
        Public Property Connection As ADODB.Connection Implements ZestManLib.IZestawienieComDane.Connection
        Public Property PersonelIdentyfikator As String Implements ZestManLib.IZestawienieComDane.PersonelIdentyfikator
        Public Property MagazynId As Integer Implements ZestManLib.IZestawienieComDane.MagazynId
        Public Property Program As ZestManLib.ComProgramINT = ZestManLib.ComProgramINT.gt Implements ZestManLib.IZestawienieComDane.Program
        Public Property WersjaBazyDanych As String Implements ZestManLib.IZestawienieComDane.WersjaBazyDanych
    End Class

    ''' <summary>Rejestracja wtyczki: wartość Plik klucza, który czyta GT_COM.DllFileName.</summary>
    Public Sub ZarejestrujWtyczke(SciezkaDll As String)
        Using rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\InsERT Sp. z o.o.\\WlasneCOM\\KompletacjaMELRATRA_COM.KompletacjaMELRATRAClass")
            rk.SetValue("Plik", SciezkaDll)
        End Using
    End Sub

    Sub Main(Argumenty() As String)
        Dim Dane As New DaneGospodarza With {.Connection = New ADODB.Connection, .PersonelIdentyfikator = Argumenty(1), .MagazynId = CInt(Argumenty(2)), .WersjaBazyDanych = Argumenty(3)}
        Dane.Connection.Open(Argumenty(0))
        ZarejestrujWtyczke(GetType(KompletacjaMELRATRA_COM.KompletacjaMELRATRAClass).Assembly.Location)
        Dim Wtyczka As ZestManLib.IZestawienieWlasne = New KompletacjaMELRATRA_COM.KompletacjaMELRATRAClass
        Console.WriteLine(Wtyczka.Nazwa)
        Console.WriteLine(Wtyczka.Opis)
        Console.WriteLine(Wtyczka.Programy)
        Wtyczka.Wykonaj(Dane)
    End Sub
End Module
