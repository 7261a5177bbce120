''' <summary>
''' Odczyt i zapis ustawień programu w rejestrze: SOFTWARE\NazwaProgramu bieżącego użytkownika
''' (LokalnaMaszyna = True: komputera). Mono trzyma rejestr w plikach.
''' </summary>
Public Class RegistryConfiguration
    Private ReadOnly LKlucz As String
    Private ReadOnly LRejestr As Microsoft.Win32.RegistryKey

    Public Sub New(NazwaProgramu As String, LokalnaMaszyna As Boolean)
        LKlucz = "SOFTWARE\" & NazwaProgramu
        LRejestr = If(LokalnaMaszyna, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
    End Sub

    Public Function ReadRegConfigKey(Nazwa As String, Domyslna As Object) As Object
        Using rk As Microsoft.Win32.RegistryKey = LRejestr.OpenSubKey(LKlucz, False)
            If rk Is Nothing Then Return Domyslna
            Return rk.GetValue(Nazwa, Domyslna)
        End Using
    End Function

    Public Sub WriteRegConfigKey(Nazwa As String, Wartosc As Object)
        Using rk As Microsoft.Win32.RegistryKey = LRejestr.CreateSubKey(LKlucz)
            rk.SetValue(Nazwa, Wartosc)
        End Using
    End Sub
End Class
