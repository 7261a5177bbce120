''' <summary>
''' Holds shared program settings with their defaults: a registry project label, version text,
''' licence name and number, a demo flag and date, permission level, password expiry, seat count,
''' service login fields and program number 7.
''' </summary>
Public Class Form1

    Public Const reg_proj = "Numery Licencji dla GET IT"
    Public Shared reg_proj_Wersja As String = "1.0 05.11.2012"

    Public Shared oknip As String = "111-11-11-111"
    Public Shared licnazwa As String = "Wersja Demonstracyjna"
    Public Shared demo As Boolean = False
    Public Shared demodata As Date = "2011/09/30"
    Public Shared Licencja_Numer As Int32 = 0
    Public Shared WersjaUprawenien As Int32 = 100
    Public Shared Data_Waznosci_Hasla As Date
    Public Shared SerwisInsert As Boolean = False
    Public Shared Liczba_Stanowisk As Int32
    Public Shared Login_Serwis As String = ""
    Public Shared Haslo_Serwis As String
    Public Shared Master_Haslo_Serwis As String
    Public Shared ProgramNumer As Byte = 7

End Class
