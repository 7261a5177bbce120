' Wtyczka tak, jak woła ją gospodarz (przykład stubs/Gospodarz): Wykonaj uruchamia program z argumentem.
Imports KompletacjaMELRATRA_COM

Public Class TestyWtyczki

    ''' <summary>
    ''' Location of the plugin assembly. The tests register it with the host and expect the program
    ''' to be launched from the same directory.
    ''' </summary>
    Private Shared ReadOnly SciezkaDll As String = GetType(KompletacjaMELRATRAClass).Assembly.Location

    ''' <summary>Wiersze poleceń procesów programu (pod Mono nazwą procesu jest mono-sgen, więc szuka się po /proc).</summary>
    Private Shared Function ProcesyProgramu() As Dictionary(Of Integer, String())
        Dim Wynik As New Dictionary(Of Integer, String())
        For Each Katalog As String In IO.Directory.GetDirectories("/proc")
            Dim Pid As Integer
            If Not Integer.TryParse(IO.Path.GetFileName(Katalog), Pid) Then Continue For
            Try
                ' /proc/<pid>/cmdline holds NUL-separated arguments. A process that exits between
                ' listing and reading throws, and that exception is swallowed.
                Dim Linia() As String = IO.File.ReadAllText(Katalog & "/cmdline").Split({Chr(0)}, StringSplitOptions.RemoveEmptyEntries)
                ' Matching any argument, not the process name, also catches the program when a
                ' host runtime is the first argument.
                If Linia.Any(Function(a) a.EndsWith("KompletacjaMELRATRA.exe")) Then Wynik(Pid) = Linia
            Catch ex As Exception
            End Try
        Next
        Return Wynik
    End Function

    Private Shared Function Wykonaj(Dane As ZestManLib.IZestawienieComDane, ByRef Nowy As String()) As String()
        ' Taking a snapshot first means that only processes started by the plugin call count as
        ' new.
        Dim Przed = ProcesyProgramu()
        Dim Komunikaty = ZKomunikatami(Sub() Call New KompletacjaMELRATRAClass().Wykonaj(Dane))
        Nowy = Nothing
        ' Polls every 20 ms for up to 3 seconds and stops at the first new process. If none
        ' appears, Nowy stays Nothing, which the failure tests assert.
        Dim Koniec As Date = Now.AddSeconds(3)
        While Nowy Is Nothing AndAlso Now < Koniec
            For Each p In ProcesyProgramu().Where(Function(x) Not Przed.ContainsKey(x.Key))
                Nowy = p.Value
                ' Kills the launched program so it does not outlive the test.
                Process.GetProcessById(p.Key).Kill()
            Next
            Threading.Thread.Sleep(20)
        End While
        Return Komunikaty.ToArray()
    End Function

    <Fact>
    Public Sub Wykonaj_ZnanyIdentyfikatorUruchamiaProgramZArgumentem()
        Gospodarz.Gospodarz.ZarejestrujWtyczke(SciezkaDll)
        Dim Wtyczka As ZestManLib.IZestawienieWlasne = New KompletacjaMELRATRAClass
        Assert.Equal({"Kompletacja dla Subiekta GT", "1"}, {Wtyczka.Nazwa, Wtyczka.Programy.ToString})
        Assert.Contains("FS/PA/ZK", Wtyczka.Opis)
        Dim Linia As String() = Nothing
        Assert.Empty(Wykonaj(DaneGospodarza("JKOWAL"), Linia))
        Assert.NotNull(Linia)
        ' The next-to-last argument is the program path. The last argument is the single parameter
        ' passed to it.
        Assert.Equal(IO.Path.GetDirectoryName(SciezkaDll) & "\KompletacjaMELRATRA.exe", Linia(Linia.Length - 2))
        Dim Argument As String = Linia.Last()
        Assert.EndsWith("TzG3", Argument)
        ' The argument minus its fixed 4-character ending is passed through Hex2Str and split on
        ' Chr(254) into fields.
        Dim Wartosci() As String = Hex2Str(Argument.Substring(0, Argument.Length - 4)).Split(Chr(254))
        Assert.Equal({"2", "2", "Kowalski Jan", "Haslo2", "0", "melratra", SerwerSql, "melratra"}, Wartosci.Take(8).ToArray())
        Assert.Equal({"Melratra1", ""}, {PassDeCode(Wartosci(8)), Wartosci(9)})
        ' Running the plugin leaves the user id in shared state on the class.
        Assert.Equal(2, KompletacjaMELRATRAClass.GTStruct.GTUserId)
    End Sub

    <Fact>
    Public Sub Wykonaj_NieznanyUzytkownikZamknietePolaczenieIBrakProgramu()
        Gospodarz.Gospodarz.ZarejestrujWtyczke(SciezkaDll)
        Dim Linia As String() = Nothing
        Assert.Equal({"Brak podanego użytkownika w bazie danych", "Bład uruchomienia połączenia z bazą Insert GT"}, Wykonaj(DaneGospodarza("NIKT"), Linia))
        Assert.Null(Linia)
        Dim Zamkniete = DaneGospodarza("JKOWAL")
        Zamkniete.Connection.Close()
        Assert.Equal({"Nie otwarte połączenie z bazą danych", "Bład uruchomienia połączenia z bazą Insert GT"}, Wykonaj(Zamkniete, Linia))
        Assert.Null(Linia)
        ' The test expects that a registration pointing into the temp directory yields the
        ' missing-program message and no launch.
        Gospodarz.Gospodarz.ZarejestrujWtyczke(IO.Path.Combine(IO.Path.GetTempPath(), "KompletacjaMELRATRA_COM.dll"))
        Try
            Assert.Equal({"Brak pliku z programem głównym"}, Wykonaj(DaneGospodarza("JKOWAL"), Linia))
            Assert.Null(Linia)
        Finally
            ' Registration is shared, so it is restored even if the assertions fail.
            Gospodarz.Gospodarz.ZarejestrujWtyczke(SciezkaDll)
        End Try
    End Sub
End Class
