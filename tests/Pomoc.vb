' Pomocnicze procedury testów: zamykanie okien komunikatów (blad pokazuje MsgBox) i połączenie z
' zastępstwem SQL Server (stubs/start.sh; port z SQL_PORT).
Module Pomoc
    Public ReadOnly PortSql As String = If(Environment.GetEnvironmentVariable("SQL_PORT"), "14330")
    Public ReadOnly SerwerSql As String = "127.0.0.1," & PortSql

    Public Function NowePolaczenie(Optional Haslo As String = "Melratra1") As SqlClient.SqlConnection
        Return New SqlClient.SqlConnection("server=" & SerwerSql & ";uid=melratra;pwd=" & Haslo & ";database=melratra")
    End Function

    ''' <summary>Dane, które gospodarz (stubs/Gospodarz) podaje wtyczce: otwarte połączenie ADODB, operator, magazyn 2.</summary>
    Public Function DaneGospodarza(Identyfikator As String, Optional Wersja As String = "1.47.2") As Gospodarz.Gospodarz.DaneGospodarza
        Dim Dane As New Gospodarz.Gospodarz.DaneGospodarza With {.Connection = New ADODB.Connection, .PersonelIdentyfikator = Identyfikator, .MagazynId = 2, .WersjaBazyDanych = Wersja}
        Dane.Connection.Open("Provider=SQLOLEDB;Data Source=" & SerwerSql & ";Initial Catalog=melratra;User ID=melratra;Password=Melratra1")
        Return Dane
    End Function

    ''' <summary>Wykonuje akcję na nowym wątku w podanej kulturze (program zakłada polską).</summary>
    Public Sub WKulturze(Kultura As String, Akcja As Action)
        Dim Wyjatek As Exception = Nothing
        Dim Watek As New Threading.Thread(Sub()
                                              Try
                                                  Akcja()
                                              Catch ex As Exception
                                                  Wyjatek = ex
                                              End Try
                                          End Sub) With {.CurrentCulture = New Globalization.CultureInfo(Kultura)}
        Watek.Start() : Watek.Join()
        If Wyjatek IsNot Nothing Then Throw New Exception(Wyjatek.Message, Wyjatek)
    End Sub

    ''' <summary>Wykonuje akcję, co chwilę wołając Obsluga (np. zamykanie okien); zwraca teksty zamkniętych komunikatów.</summary>
    Public Function ZKomunikatami(Akcja As Action, Optional Obsluga As Action = Nothing) As List(Of String)
        Dim Teksty As New List(Of String)
        Dim Zegar As New Timer With {.Interval = 300}
        AddHandler Zegar.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.GetType.Name.Contains("MessageBox") Then
                                           Dim Pole As Reflection.FieldInfo = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           Teksty.Add(If(Pole Is Nothing, f.Text, CStr(Pole.GetValue(f))))
                                           f.Close()
                                       End If
                                   Next
                                   If Obsluga IsNot Nothing Then Obsluga()
                               End Sub
        Zegar.Start()
        Try
            Akcja()
        Finally
            Zegar.Stop() : Zegar.Dispose()
        End Try
        Return Teksty
    End Function
    ''' <summary>Pole prywatne obiektu (klasy testowane trzymają kontrolki wyboru w polach prywatnych).</summary>
    Public Function Pole(Obiekt As Object, Nazwa As String) As Object
        Return Obiekt.GetType.GetField(Nazwa, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(Obiekt)
    End Function

    ''' <summary>Obsługa dla ZKomunikatami: wykonuje Akcja na każdym otwartym oknie typu T.</summary>
    Public Function NaOknie(Of T As Form)(Akcja As Action(Of T)) As Action
        Return Sub()
                   For Each f As T In Application.OpenForms.OfType(Of T).ToList()
                       Akcja(f)
                   Next
               End Sub
    End Function

    ''' <summary>Czeka (z obsługą komunikatów) aż warunek się spełni, najwyżej 10 s.</summary>
    Public Function Poczekaj(Warunek As Func(Of Boolean)) As Boolean
        Dim Koniec As Date = Now.AddSeconds(10)
        While Not Warunek() AndAlso Now < Koniec
            Application.DoEvents() : Threading.Thread.Sleep(50)
        End While
        Return Warunek()
    End Function
End Module
