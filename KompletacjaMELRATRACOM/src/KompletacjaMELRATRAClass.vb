''' <summary>
''' Hands the host's current session to a separate executable. Wykonaj closes the previous shared
''' connection and rebuilds GTStruct through GT_COM.GTConnection. It packs warehouse, user and SQL
''' login data into one argument and starts KompletacjaMELRATRA.exe from the folder of the
''' registered component. Nazwa, Opis and Programy describe the report to the host and tie it to the
''' gt program. The launch is skipped with a message when setup fails, another instance is running
''' or the executable is missing.
''' </summary>
Public Class KompletacjaMELRATRAClass
    Implements ZestManLib.IZestawienieWlasne
    ''' <summary>
    ''' Shared, so all instances see one structure, replaced on every Wykonaj once its connection is closed.
    ''' </summary>
    Public Shared GTStruct As GT_COM.StructBazaSQL

    ReadOnly Property Nazwa() As String Implements ZestManLib.IZestawienieWlasne.Nazwa
        Get
            Nazwa = "Kompletacja dla Subiekta GT"
        End Get
    End Property
    ReadOnly Property Opis() As String Implements ZestManLib.IZestawienieWlasne.Opis
        Get
            Opis = "Program umożliwia zbiorcze kompletowanie towarów na dokumentach FS/PA/ZK i wykonanie skutku magazynowego na tych dokumentach oraz zbiorcze realizowanie ZK i fiskalizowanie. Przykładowa Firma Jan Kowalski 2018 http://www.przyklad.example"
        End Get
    End Property
    ReadOnly Property Programy() As Integer Implements ZestManLib.IZestawienieWlasne.Programy
        Get
            Programy = ZestManLib.ComProgramINT.gt
        End Get
    End Property
    Sub Wykonaj(ByVal pZestawienieComDane As ZestManLib.IZestawienieComDane) Implements ZestManLib.IZestawienieWlasne.Wykonaj
        Dim ProgramWPath As String
        Dim i As Int16
        Dim ParamString As String
        Dim [ParamArray](9) As String
        Dim ProgramPlikEXE As String = "KompletacjaMELRATRA.exe"

        Try
            ' Closes the connection left by the previous run before GTStruct is replaced; the new
            ' connection also stays open after this method returns.
            ZamknijSQL(GTStruct.SqlConn)
            GTStruct = GT_COM.GTConnection(pZestawienieComDane)
            If Not GTStruct.InitOK Then blad("Bład uruchomienia połączenia z bazą Insert GT", Nothing, Nothing, Nothing) : Exit Sub

            ' Field order matters to the receiving program. Index 0 takes the host's warehouse id
            ' directly rather than GTMagazynId, and index 8 holds the SQL password after PassCode.
            [ParamArray](0) = pZestawienieComDane.MagazynId.ToString
            [ParamArray](1) = GTStruct.GTUserId.ToString
            [ParamArray](2) = GTStruct.GTUserNazwiskoImie
            [ParamArray](3) = GTStruct.GTUserHaslo
            [ParamArray](4) = CStr(IIf(GTStruct.WinAuth, "1", "0"))
            [ParamArray](5) = GTStruct.SqlBaza
            [ParamArray](6) = GTStruct.SqlSrv
            [ParamArray](7) = GTStruct.SqlLogin
            [ParamArray](8) = PassCode(GTStruct.SqlHaslo)

            ParamString = ""
            ' Each of the nine fields, the last one included, is followed by Chr(254), so the
            ' string ends with a separator.
            For i = 0 To 8
                ParamString = ParamString & [ParamArray](i) & Chr(254)
            Next i
            ParamString = Str2Hex(ParamString)
            ' The executable is expected in the same folder as the registered component's file.
            ProgramWPath = GT_COM.DllFileName("KompletacjaMELRATRA_COM.KompletacjaMELRATRAClass")
            ProgramWPath = IO.Path.GetDirectoryName(ProgramWPath) & "\" & ProgramPlikEXE

            ' Launch is refused while any local process named KompletacjaMELRATRA runs, compared
            ' case-insensitively.
            For Each Proc As Process In Process.GetProcesses
                If Proc.ProcessName.Trim.ToUpper = "KompletacjaMELRATRA".ToUpper Then
                    blad("Jest już uruchomiony program na tym stanowisku", Nothing, Nothing, Nothing)
                    Exit Sub
                End If
            Next
            If IO.File.Exists(ProgramWPath) Then
                ' The converted parameters and a fixed suffix are wrapped in quotes, so the
                ' program receives them as a single command-line argument.
                Process.Start(ProgramWPath, """" & ParamString & "TzG3" & """")
            Else
                blad("Brak pliku z programem głównym", Nothing, Nothing, Nothing)
            End If

        Catch ex As Exception
            blad("Błąd w pliku COM", ex, Nothing, Nothing)
        End Try
    End Sub

End Class
