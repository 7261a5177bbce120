' Zastępstwo (stand-in) biblioteki ZestManLib programu gospodarza (ERP): tylko deklaracje,
' których używają KompletacjaMELRATRAClass i GT_COM. IZestawienieComDane implementuje gospodarz
' (tutaj: przykład stubs/Gospodarz).
Namespace ZestManLib

    Public Enum ComProgramINT
        gt = 1
    End Enum

    Public Interface IZestawienieComDane
        ReadOnly Property Connection As ADODB.Connection
        ReadOnly Property PersonelIdentyfikator As String
        ReadOnly Property MagazynId As Integer
        ReadOnly Property Program As ComProgramINT
        ReadOnly Property WersjaBazyDanych As String
    End Interface

    Public Interface IZestawienieWlasne
        ReadOnly Property Nazwa As String
        ReadOnly Property Opis As String
        ReadOnly Property Programy As Integer
        Sub Wykonaj(ByVal pZestawienieComDane As IZestawienieComDane)
    End Interface

End Namespace
