Option Strict On
Option Explicit On

''' <summary>
''' GT_WyborDaty - obietk wielofunkcyjny kontrolka do Win Form  (LinkLabel + menu kontekstowe)
''' Ogólny obiekt wielofunkcyjny, wykorzystywany do pobrania i konwersji daty w kodzie służącym do komunikacji
''' Klient - kod wywołujący (metody) 
''' Kontr  - kontrolka wyswietlana (wybór daty)
''' 
''' Wszystkie metody i procedury są opisane w komentarzach Wygodniej pracuje się czytając w edytorze V-S3 (Intellisense)
''' 
''' Grupa metod dla Klienta (Main)
'''  Init : Inicjacja, nalezy podac (i) painer na pola do łączenia (LinkLabela) (ii) startowy okres wyboru
'''        do wyboru są jeden z elementów z listy okresów ale położnonego na trzecim rzędzie podczas wywołania Init
'''        Dostepne sa takze wlasne procedury obsługi zdarzeń
'''  ZmienOkresWyswietlany : Dac można po zainicjowaniu - nowy okres wyboru, z listy okresów na 3 rzędzie menu
'''  Zakoncz : Wołane jako że wszystko się kończy. Najważniejsze jest zabicie zdarzeń
''' 
''' 
''' Grupa procedur dla kontrolki (wewnątrz obiektu)
'''    lnk_click           : Odbiera zdarzenie naciśnięcia na LinkLabel - i rozwija przygotowane menu kontekstowe
'''    MenuCheck           : Zaznacza i przypisuje dane do menu kontekstowego
'''    MnuNieokreslony_Click : Menu nieokreślonego okresu (jawna sprawa)
'''    MnuDownDz           : Wybór konkretego dnia 
'''    MnuDownMc           : Wybór konkretnego miesiąca
'''    MnuDownRok          : Wybór wybranego roku
'''    MnuDownOkres        : Wybór dwóch dat - od - do
'''    MnuOst30dni         : Wybór ostatnich 30 dni od teraz wstecz
'''    MnuOst60dni         : Wybór ostatnich 60 dni od teraz wstecz
'''    MnuOst7dni          : Wybór ostatnich 7 dni od teraz wstecz
'''    MnuBiezDzien        : Wybór okresu bieżący dzień
'''    MnuBiezTyg          : Wybór okresu bieżący tydzień (poniedziałek-niedziela), względem ustawień jezykowych
'''    MnuBiezMc           : Wybór okresu bieżący miesiąc
'''    MnuPoprzMc          : Wybór okresu poprzedni miesiąc
'''    MnuBiezKw           : Wybór okresu bieżąca kwartał
'''    MnuBiezRok          : Wybór okresu bieżący rok - od 01-01 do 31-12
''' 
''' </summary>
Public Class GT_WyborDaty
   Dim Llnk As LinkLabel = Nothing              'LinkLabel - przy którym rozwijane będzie menu kontekstowe
   Dim LMnu As ContextMenuStrip = Nothing       'Menu kontekstowe(menu rozwijane)
   Dim LDataOd, LDataDo As DateTime             'Okres wybrany w menu
   Dim LDataNieokreslona As Boolean = False     'Czy data okresu jest nieokreślona
   Dim LInited As Boolean = False               'Czy procedura Init została uruchomiona poprawnie
   Dim LPierwotnyTekstLinka As String = ""      'Widoczny tekst na LinkLabel do przywrócenia przed inicjacj
   Dim MnuNieokreslony, MnuBiezDzien, MnuBiezTyg, MnuBiezMc, MnuPoprzMc, MnuBiezRok, MnuBiezKw, MnuOst7dni, MnuOst30dni, MnuOst60dni As ToolStripMenuItem
   Dim MnuDownDz, MnuDownMc, MnuDownRok, MnuDownOkres As ToolStripMenuItem
   Dim ToolStripSeparator1, ToolStripSeparator2, ToolStripSeparator3 As ToolStripSeparator
   ''' <summary>
   ''' Stays BrakWyboru until a period is selected.
   ''' </summary>
   Dim AktualnyWybor As enumWyborDatyOkresy = enumWyborDatyOkresy.BrakWyboru
   ''' <summary>
   ''' Carries no data. Read DataOd, DataDo, DataDowolna and WybranyRodzajOkresu in the handler.
   ''' </summary>
   Public Event PoZmianieDaty()
   Dim ProcToRunAfterClick As System.EventHandler = Nothing   'Dodatkowa procedura wołana po wybraniu pozycji w menu
   ''' <summary>
   ''' Callers always get whole days. The stored start may carry a time from a dialog or from
   ''' ZmienOkresWyswietlany, but DataOd is cut back to midnight.
   ''' </summary>
   ReadOnly Property DataOd As Date
      Get
         Return New Date(LDataOd.Year, LDataOd.Month, LDataOd.Day, 0, 0, 0)
      End Get
   End Property
   ''' <summary>
   ''' The end is always pushed to 23:59:59 of its day, so a filter using &lt;= DataDo includes the
   ''' whole last day.
   ''' </summary>
   ReadOnly Property DataDo As Date
      Get
         Return New Date(LDataDo.Year, LDataDo.Month, LDataDo.Day, 23, 59, 59)
      End Get
   End Property
   ''' <summary>
   ''' Zwraca rodzaj okresu wybranego jako Okres - Enumerator
   ''' </summary>
   ReadOnly Property WybranyRodzajOkresu As enumWyborDatyOkresy
      Get
         Return AktualnyWybor
      End Get
   End Property
   ''' <summary>
   ''' True, gdy rodzaj okresu jest typu DataDowolna
   ''' </summary>
   ReadOnly Property DataDowolna As Boolean
      Get
         Return LDataNieokreslona
      End Get
   End Property
   ''' <summary>
   ''' True, jesli LinkLabel może pokazywać
   ''' </summary>
   Property Visible As Boolean
      Get
         ' Valid only after Init has assigned the LinkLabel. Before that Llnk is Nothing.
         Return Me.Llnk.Visible
      End Get
      Set(ByVal value As Boolean)
         Llnk.Visible = value
      End Set
   End Property
   ''' <summary>
   ''' Dodaje procedurę do uruchomienia po wyborze elementu w menu
   ''' </summary>
   Sub DodajUruchomienieProceduryPoZmianieDaty(AddressOfProcedure As System.EventHandler)
      ' Only one procedure is held, so a later call replaces the earlier one.
      ProcToRunAfterClick = AddressOfProcedure
   End Sub
   ''' <summary>
   ''' Inicjuje obiekt, przygotowuje do stosowania. Należy wywołać przed użyciem.
   ''' </summary>
   ''' <param name="LinkLabelWinForm">LinkLabel do działania</param>
   ''' <param name="OkresStartowy">Kówny wybór</param>
   ''' <returns>True, gdy ok</returns>
   ''' <remarks>Należy powołać się na właściwości i poprzełączać menu</remarks>
   Function Init(ByVal LinkLabelWinForm As LinkLabel,
                 ByVal OkresStartowy As enumWyborDatyOkresy) As Boolean
      Dim NiePrzerwano As Boolean = True
      LMnu = New ContextMenuStrip
      Me.Llnk = LinkLabelWinForm
      ' Kept so Zakoncz can put the label's own text back.
      Me.LPierwotnyTekstLinka = Llnk.Text
      Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
      'inicjujemy elementy menu
      MnuNieokreslony = New ToolStripMenuItem
      ToolStripSeparator1 = New ToolStripSeparator
      MnuBiezDzien = New ToolStripMenuItem
      MnuBiezTyg = New ToolStripMenuItem
      MnuBiezMc = New ToolStripMenuItem
      MnuPoprzMc = New ToolStripMenuItem
      MnuBiezRok = New ToolStripMenuItem
      MnuBiezKw = New ToolStripMenuItem
      ToolStripSeparator2 = New ToolStripSeparator
      MnuOst7dni = New ToolStripMenuItem
      MnuOst30dni = New ToolStripMenuItem
      MnuOst60dni = New ToolStripMenuItem
      ToolStripSeparator3 = New ToolStripSeparator
      MnuDownDz = New ToolStripMenuItem
      MnuDownMc = New ToolStripMenuItem
      MnuDownRok = New ToolStripMenuItem
      MnuDownOkres = New ToolStripMenuItem

      Llnk.ActiveLinkColor = System.Drawing.SystemColors.Highlight
      Llnk.AutoSize = True
      Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline
      Llnk.LinkColor = SystemColors.WindowText
      Llnk.MinimumSize = New System.Drawing.Size(0, 20) 'Rozmiar taki jak w innych polach - jego minowałość

      ' LMnu
      Me.LMnu.SuspendLayout()
      Me.LMnu.Items.Clear()
      ' Menu order comes from this array, not from the creation order above. The quarter item
      ' comes before the year item.
      Me.LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuNieokreslony, Me.ToolStripSeparator1, Me.MnuBiezDzien, Me.MnuBiezTyg, Me.MnuBiezMc, Me.MnuPoprzMc, Me.MnuBiezKw, Me.MnuBiezRok, Me.ToolStripSeparator2, Me.MnuOst7dni, Me.MnuOst30dni, Me.MnuOst60dni, Me.ToolStripSeparator3, Me.MnuDownDz, Me.MnuDownMc, Me.MnuDownRok, Me.MnuDownOkres})
      Me.LMnu.Name = "LMnu"
      Me.LMnu.Size = New System.Drawing.Size(164, 286)

      ' MnuNieokreslony
      Me.MnuNieokreslony.Name = "MnuNieokreslony"
      Me.MnuNieokreslony.Size = New System.Drawing.Size(163, 22)
      Me.MnuNieokreslony.Text = "(nieokreślony)"
      Me.MnuNieokreslony.Tag = enumWyborDatyOkresy.Nieokreslony

      ' ToolStripSeparator1
      Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
      Me.ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
      ' MnuBiezDzien
      Me.MnuBiezDzien.Name = "MnuBiezDzien"
      Me.MnuBiezDzien.Size = New System.Drawing.Size(163, 22)
      Me.MnuBiezDzien.Text = "bieżący dzień"
      Me.MnuBiezDzien.Tag = enumWyborDatyOkresy.BiezacyDzien
      ' MnuBiezTyg
      Me.MnuBiezTyg.Name = "MnuBiezTyg"
      Me.MnuBiezTyg.Size = New System.Drawing.Size(163, 22)
      Me.MnuBiezTyg.Text = "bieżący tydzień"
      Me.MnuBiezTyg.Tag = enumWyborDatyOkresy.BiezacyTydzien
      ' MnuBiezMc
      Me.MnuBiezMc.Name = "MnuBiezMc"
      Me.MnuBiezMc.Size = New System.Drawing.Size(163, 22)
      Me.MnuBiezMc.Text = "bieżący miesiąc"
      Me.MnuBiezMc.Tag = enumWyborDatyOkresy.BiezacyMiesiac
      ' MnuPoprzMc
      Me.MnuPoprzMc.Name = "MnuPoprzMc"
      Me.MnuPoprzMc.Size = New System.Drawing.Size(163, 22)
      Me.MnuPoprzMc.Text = "poprzedni miesiąc"
      Me.MnuPoprzMc.Tag = enumWyborDatyOkresy.PoprzedniMiesiac
      ' MnuBiezRok
      Me.MnuBiezRok.Name = "MnuBiezRok"
      Me.MnuBiezRok.Size = New System.Drawing.Size(163, 22)
      Me.MnuBiezRok.Text = "bieżący rok"
      Me.MnuBiezRok.Tag = enumWyborDatyOkresy.BiezacyRok
      ' MnuBiezKw
      Me.MnuBiezKw.Name = "MnuBiezKw"
      Me.MnuBiezKw.Size = New System.Drawing.Size(163, 22)
      Me.MnuBiezKw.Text = "bieżący kwartał"
      Me.MnuBiezKw.Tag = enumWyborDatyOkresy.BiezacyKwartal
      ' ToolStripSeparator2
      Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
      Me.ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)
      ' MnuOst7dni
      Me.MnuOst7dni.Name = "MnuOst7dni"
      Me.MnuOst7dni.Size = New System.Drawing.Size(163, 22)
      Me.MnuOst7dni.Text = "ostatnie 7 dni"
      Me.MnuOst7dni.Tag = enumWyborDatyOkresy.Ostatnie7Dni
      ' MnuOst30dni
      Me.MnuOst30dni.Name = "MnuOst30dni"
      Me.MnuOst30dni.Size = New System.Drawing.Size(163, 22)
      Me.MnuOst30dni.Text = "ostatnie 30 dni"
      Me.MnuOst30dni.Tag = enumWyborDatyOkresy.Ostatnie30Dni
      ' MnuOst60dni
      Me.MnuOst60dni.Name = "MnuOst60dni"
      Me.MnuOst60dni.Size = New System.Drawing.Size(163, 22)
      Me.MnuOst60dni.Text = "ostatnie 60 dni"
      Me.MnuOst60dni.Tag = enumWyborDatyOkresy.Ostatnie60Dni
      ' ToolStripSeparator3
      Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
      Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
      ' MnuDownDz
      Me.MnuDownDz.Name = "MnuDownDz"
      Me.MnuDownDz.Size = New System.Drawing.Size(163, 22)
      Me.MnuDownDz.Text = "dowolny dzień"
      Me.MnuDownDz.Tag = enumWyborDatyOkresy.DowolnyDzien
      ' MnuDownMc
      Me.MnuDownMc.Name = "MnuDownMc"
      Me.MnuDownMc.Size = New System.Drawing.Size(163, 22)
      Me.MnuDownMc.Text = "dowolny miesiąc"
      Me.MnuDownMc.Tag = enumWyborDatyOkresy.DowolnyMiesiac
      ' MnuDownRok
      Me.MnuDownRok.Name = "MnuDownRok"
      Me.MnuDownRok.Size = New System.Drawing.Size(163, 22)
      Me.MnuDownRok.Text = "dowolny rok"
      Me.MnuDownRok.Tag = enumWyborDatyOkresy.DowolnyRok
      ' MnuDownOkres
      Me.MnuDownOkres.Name = "MnuDownOkres"
      Me.MnuDownOkres.Size = New System.Drawing.Size(163, 22)
      Me.MnuDownOkres.Text = "dowolny okres"
      Me.MnuDownOkres.Tag = enumWyborDatyOkresy.DowolnyOkres
      Me.LMnu.ResumeLayout(False)
      'Inicjacja Menu
      Me.LMnu.Tag = Nothing

      'Inicyjacja Zdarzeń
      RemoveHandler MnuBiezDzien.Click, New System.EventHandler(AddressOf Me.MnuBiezDzien_Click)
      AddHandler MnuBiezDzien.Click, New System.EventHandler(AddressOf Me.MnuBiezDzien_Click)
      RemoveHandler MnuBiezTyg.Click, New System.EventHandler(AddressOf Me.MnuBiezTyg_Click)
      AddHandler MnuBiezTyg.Click, New System.EventHandler(AddressOf Me.MnuBiezTyg_Click)
      RemoveHandler MnuBiezMc.Click, New System.EventHandler(AddressOf Me.MnuBiezMc_Click)
      AddHandler MnuBiezMc.Click, New System.EventHandler(AddressOf Me.MnuBiezMc_Click)
      RemoveHandler MnuPoprzMc.Click, New System.EventHandler(AddressOf Me.MnuPoprzMc_Click)
      AddHandler MnuPoprzMc.Click, New System.EventHandler(AddressOf Me.MnuPoprzMc_Click)
      RemoveHandler MnuBiezKw.Click, New System.EventHandler(AddressOf Me.MnuBiezKw_Click)
      AddHandler MnuBiezKw.Click, New System.EventHandler(AddressOf Me.MnuBiezKw_Click)
      RemoveHandler MnuBiezRok.Click, New System.EventHandler(AddressOf Me.MnuBiezRok_Click)
      AddHandler MnuBiezRok.Click, New System.EventHandler(AddressOf Me.MnuBiezRok_Click)
      RemoveHandler MnuNieokreslony.Click, New System.EventHandler(AddressOf Me.MnuNieokreslony_Click)
      AddHandler MnuNieokreslony.Click, New System.EventHandler(AddressOf Me.MnuNieokreslony_Click)
      RemoveHandler MnuOst7dni.Click, New System.EventHandler(AddressOf Me.MnuOst7dni_Click)
      AddHandler MnuOst7dni.Click, New System.EventHandler(AddressOf Me.MnuOst7dni_Click)
      RemoveHandler MnuOst30dni.Click, New System.EventHandler(AddressOf Me.MnuOst30dni_Click)
      AddHandler MnuOst30dni.Click, New System.EventHandler(AddressOf Me.MnuOst30dni_Click)
      RemoveHandler MnuOst60dni.Click, New System.EventHandler(AddressOf Me.MnuOst60dni_Click)
      AddHandler MnuOst60dni.Click, New System.EventHandler(AddressOf Me.MnuOst60dni_Click)
      'Zdarzenia Menu
      RemoveHandler Llnk.LinkClicked, New System.Windows.Forms.LinkLabelLinkClickedEventHandler(AddressOf Me.lnk_click)
      AddHandler Llnk.LinkClicked, New System.Windows.Forms.LinkLabelLinkClickedEventHandler(AddressOf Me.lnk_click)

      'Wybór dowolnego wybranego dnia zamknięcie od do
      RemoveHandler MnuDownDz.Click, New System.EventHandler(AddressOf Me.MnuDownDz_Click)
      AddHandler MnuDownDz.Click, New System.EventHandler(AddressOf Me.MnuDownDz_Click)
      'Wybór dowolnego wybranego miesiąca costam 
      RemoveHandler MnuDownMc.Click, New System.EventHandler(AddressOf Me.MnuDownMc_Click)
      AddHandler MnuDownMc.Click, New System.EventHandler(AddressOf Me.MnuDownMc_Click)
      RemoveHandler MnuDownRok.Click, New System.EventHandler(AddressOf Me.MnuDownRok_Click)
      AddHandler MnuDownRok.Click, New System.EventHandler(AddressOf Me.MnuDownRok_Click)
      RemoveHandler MnuDownOkres.Click, New System.EventHandler(AddressOf Me.MnuDownOkres_Click)
      AddHandler MnuDownOkres.Click, New System.EventHandler(AddressOf Me.MnuDownOkres_Click)
      'Wyborem konkretnego okresu startowego ustawiamy menu i okres
      Select Case OkresStartowy
         Case Is = enumWyborDatyOkresy.Nieokreslony
            MnuNieokreslony_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyDzien
            MnuBiezDzien_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyTydzien
            MnuBiezTyg_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyMiesiac
            MnuBiezMc_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.PoprzedniMiesiac
            MnuPoprzMc_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyKwartal
            MnuBiezKw_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyRok
            MnuBiezRok_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie30Dni
            MnuOst30dni_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie60Dni
            MnuOst60dni_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie7Dni
            MnuOst7dni_Click(Nothing, Nothing)
         Case Else
            blad("Błedny okres startowy", Nothing, Nothing, Nothing)
            NiePrzerwano = False
      End Select
      ' MenuCheck has already set AktualnyWybor from the item's Tag. This repeats it only when the
      ' startup period was valid.
      If NiePrzerwano = True Then AktualnyWybor = OkresStartowy
      Init = NiePrzerwano
      Me.LInited = NiePrzerwano
   End Function
   ''' <summary>
   ''' Zmiana opcji wybranej DataWyswietlana na podaną po inicjacji
   ''' Służy do wybory nowego zakresu w menu. Należy powołać się na Daty DataOd,DataDo
   ''' </summary>
   ''' <param name="Okres">Enumerator okres (z listy EnumWyborDatyOkresy)</param>
   ''' <param name="DataOd">Dalta Od </param>
   ''' <param name="DataDo">Date Do </param>
   ''' <returns>Tru, gdy ok</returns>
   ''' <remarks>Jedyna procedura do przyjmowania cudzych zmian</remarks>
   Function ZmienOkresWyswietlany(ByVal Okres As enumWyborDatyOkresy,
                                  Optional DataOd As DateTime = Nothing,
                                  Optional DataDo As DateTime = Nothing,
                                  Optional ByVal WyswietlBlad As Boolean = True) As Boolean
      Dim NiePrzerwano As Boolean = True
      Dim MyDtTimeFormat As System.Globalization.DateTimeFormatInfo
      ' The month name for the label comes from the current culture.
      MyDtTimeFormat = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
      Select Case Okres
         Case Is = enumWyborDatyOkresy.Nieokreslony
            MnuNieokreslony_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyDzien
            MnuBiezDzien_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyTydzien
            MnuBiezTyg_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyMiesiac
            MnuBiezMc_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.PoprzedniMiesiac
            MnuPoprzMc_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyKwartal
            MnuBiezKw_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.BiezacyRok
            MnuBiezRok_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie30Dni
            MnuOst30dni_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie60Dni
            MnuOst60dni_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.Ostatnie7Dni
            MnuOst7dni_Click(Nothing, Nothing)
         Case Is = enumWyborDatyOkresy.DowolnyDzien
            ' A day before 1900 falls back to today instead of failing. This also covers an
            ' omitted DataOd, which defaults to DateTime.MinValue.
            If DataOd < #1/1/1900# Then DataOd = Today
            Me.LDataOd = New DateTime(DataOd.Year, DataOd.Month, DataOd.Day, 0, 0, 0)
            Me.LDataDo = Me.LDataOd
            Me.LDataNieokreslona = False
            MenuCheck(MnuDownDz, dt2str(DataOd, Daty2StrEnum.Dt2StrPolska))
         Case Is = enumWyborDatyOkresy.DowolnyMiesiac
            ' An omitted DataOd defaults to DateTime.MinValue, fails this check and takes the
            ' error path.
            If DataOd >= #1/1/1900# Then
               Me.LDataOd = New DateTime(DataOd.Year, DataOd.Month, 1, 0, 0, 0)
               ' The end date is built on day 1, then moved forward one month and back one day, so
               ' it lands on the month's last day and keeps 23:59:59. Example: February 2024 gives
               ' 1 March minus one day = 29 February 23:59:59.
               Me.LDataDo = New DateTime(DataOd.Year, DataOd.Month, 1, 23, 59, 59)
               Me.LDataDo = Me.LDataDo.AddMonths(1)
               Me.LDataDo = Me.LDataDo.AddDays(-1)
               Me.LDataNieokreslona = False
               MenuCheck(MnuDownMc, MyDtTimeFormat.GetMonthName(LDataOd.Month) & " " & LDataOd.Year.ToString)
            Else
               If WyswietlBlad = True Then blad("Błędne daty okresu: " & dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, Nothing, Nothing)
               NiePrzerwano = False
            End If
         Case Is = enumWyborDatyOkresy.DowolnyOkres
            ' Both dates must be passed. An omitted DataDo defaults to DateTime.MinValue, which
            ' fails DataOd <= DataDo.
            If DataOd >= #1/1/1900# AndAlso
               DataOd <= DataDo Then
               Me.LDataOd = New DateTime(DataOd.Year, DataOd.Month, DataOd.Day, 0, 0, 0)
               Me.LDataDo = New DateTime(DataDo.Year, DataDo.Month, DataDo.Day, 23, 59, 59)
               Me.LDataNieokreslona = False
               MenuCheck(MnuDownOkres, dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska))
            Else
               If WyswietlBlad = True Then blad("Błędne daty do ustawienia okresu: " & dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, Nothing, Nothing)
               NiePrzerwano = False
            End If
         Case Is = enumWyborDatyOkresy.DowolnyRok
            If DataOd >= #1/1/1900# Then
               Me.LDataOd = New DateTime(DataOd.Year, 1, 1, 0, 0, 0)
               ' 1 January of the next year minus one day gives 31 December at 00:00. The DataDo
               ' property adds the 23:59:59.
               Me.LDataDo = Me.LDataOd.AddYears(1)
               Me.LDataDo = Me.LDataDo.AddDays(-1)
               Me.LDataNieokreslona = False
               MenuCheck(MnuDownRok, "Rok: " & LDataOd.Year.ToString)
            Else
               If WyswietlBlad = True Then blad("Błędne daty okresu: " & dt2str(DataOd, Daty2StrEnum.Dt2StrPolska) & " - " & dt2str(DataDo, Daty2StrEnum.Dt2StrPolska), Nothing, Nothing, Nothing)
               NiePrzerwano = False
            End If
         Case Else
            If WyswietlBlad = True Then blad("Błedny parametr: okres startowy", Nothing, Nothing, Nothing)
            NiePrzerwano = False
      End Select
      ZmienOkresWyswietlany = NiePrzerwano
   End Function
   ''' <summary>
   ''' Kończy obsługę obiektu (przed wyrzuceniem). Można użyć gdy zmieniamy rodzaj obiektu, nowy kontroler - Init
   ''' </summary>
   Sub Zakoncz()
      ' Nothing is undone unless Init succeeded.
      If LInited = True Then
         Me.Llnk.Text = Me.LPierwotnyTekstLinka

         'Zdarzenia pól
         RemoveHandler MnuBiezDzien.Click, New System.EventHandler(AddressOf Me.MnuBiezDzien_Click)
         RemoveHandler MnuBiezTyg.Click, New System.EventHandler(AddressOf Me.MnuBiezTyg_Click)
         RemoveHandler MnuBiezMc.Click, New System.EventHandler(AddressOf Me.MnuBiezMc_Click)
         RemoveHandler MnuPoprzMc.Click, New System.EventHandler(AddressOf Me.MnuPoprzMc_Click)
         RemoveHandler MnuBiezKw.Click, New System.EventHandler(AddressOf Me.MnuBiezKw_Click)
         RemoveHandler MnuBiezRok.Click, New System.EventHandler(AddressOf Me.MnuBiezRok_Click)
         RemoveHandler MnuNieokreslony.Click, New System.EventHandler(AddressOf Me.MnuNieokreslony_Click)
         RemoveHandler MnuOst7dni.Click, New System.EventHandler(AddressOf Me.MnuOst7dni_Click)
         RemoveHandler MnuOst30dni.Click, New System.EventHandler(AddressOf Me.MnuOst30dni_Click)
         RemoveHandler MnuOst60dni.Click, New System.EventHandler(AddressOf Me.MnuOst60dni_Click)


         'Zdarzenia Menu
         RemoveHandler Llnk.LinkClicked, New System.Windows.Forms.LinkLabelLinkClickedEventHandler(AddressOf Me.lnk_click)

         'Wybór dowolnego wybranego dnia zamknięcie od do
         RemoveHandler MnuDownDz.Click, New System.EventHandler(AddressOf Me.MnuDownDz_Click)
         'Wybór dowolnego wybranego miesiąca costam 
         RemoveHandler MnuDownMc.Click, New System.EventHandler(AddressOf Me.MnuDownMc_Click)
         RemoveHandler MnuDownRok.Click, New System.EventHandler(AddressOf Me.MnuDownRok_Click)
         RemoveHandler MnuDownOkres.Click, New System.EventHandler(AddressOf Me.MnuDownOkres_Click)
         ' After this the menu is gone. Init must run again, and it creates a new menu, before the
         ' object is used.
         Me.LMnu.Dispose() ' chyba można ale może nie trzeba
      End If
   End Sub
   ''' <summary>
   ''' Kliknięcie w wyświetlanie i rozwinięcie menu kontekstowego
   ''' </summary>
   ''' <param name="sender">LinkLabel (standard)</param>
   ''' <param name="e"> (standard)</param>
   Private Sub lnk_click(ByVal sender As System.Object, e As LinkLabelLinkClickedEventArgs)
      Dim Llnk As LinkLabel
      Llnk = CType(sender, LinkLabel)
      ' The menu opens right under the label, offset down by the label's height.
      LMnu.Show(Llnk, 0, Llnk.Height)
   End Sub
   Private Sub MenuCheck(ByVal MenuPoz As ToolStripMenuItem, ByVal text As String)
      'Zmienia zaznaczenie w menu
      Try
         If MenuPoz Is Nothing = False Then
            Dim LMnuThis As ContextMenuStrip

            ' Every item is added to the context menu in Init, so its Owner is that
            ' ContextMenuStrip. An item taken from a different kind of strip would fail this cast.
            LMnuThis = CType(MenuPoz.Owner, ContextMenuStrip)
            ' The menu's Tag holds the item checked last, so only one item is checked at a time.
            ' Init sets it to Nothing on each new menu, so the first call clears nothing.
            If LMnuThis.Tag Is Nothing = False Then
               Dim LChkItem As ToolStripMenuItem
               LChkItem = CType(LMnuThis.Tag, ToolStripMenuItem)
               LChkItem.Checked = False
            End If
            MenuPoz.Checked = True
            LMnuThis.Tag = MenuPoz
            'Tekst na wybranym linku jest nazwa pozycji w menu lub podany
            If Not (text Is Nothing) AndAlso Not String.IsNullOrEmpty(text) Then
               Llnk.Text = text & " ▼"
            Else
               Me.Llnk.Text = MenuPoz.Text & " ▼"
            End If
            'Mimo przekazanego tekstu jesli mamy okres to go ustawiamy na stałe
            Me.AktualnyWybor = CType(MenuPoz.Tag, enumWyborDatyOkresy)
            ' The event and the extra procedure both fire on every selection. This includes the
            ' startup selection made inside Init, so anything attached before Init is called then
            ' too.
            RaiseEvent PoZmianieDaty()
            If ProcToRunAfterClick Is Nothing = False Then ProcToRunAfterClick(Me, Nothing)
         End If
      Catch ex As Exception
         blad("Błąd wyboru okresu", ex, Nothing, Nothing)
      End Try
   End Sub
   Private Sub MnuNieokreslony_Click(ByVal sender As System.Object, e As EventArgs)
      ' The undefined period is stored as the fixed span from 1901-01-01 to 2099-12-31.
      ' DataDowolna reports it as True.
      LDataOd = New DateTime(1901, 1, 1)
      LDataDo = New DateTime(2099, 12, 31)
      LDataNieokreslona = True
      MenuCheck(MnuNieokreslony, Nothing)
   End Sub
   Private Sub MnuDownDz_Click(ByVal sender As System.Object, e As EventArgs)
      Dim Frm As New fm_FormFiltrDowolnyOkres
      ' With an undefined period the dialog gets no dates and starts from its own defaults.
      If LDataNieokreslona = False Then
         Frm.DataOd = LDataOd
         Frm.DataDo = LDataOd
      End If
      Frm.TylkoWyborDnia = True
      Frm.InitForm()
      Frm.ShowDialog()
      If Frm.CzyOK = True Then
         LDataOd = Frm.DataOd
         ' A single day: both ends take the dialog's start date. The properties turn it into
         ' 00:00:00-23:59:59.
         LDataDo = Frm.DataOd
         LDataNieokreslona = False
         MenuCheck(MnuDownDz, Frm.NazwaLink)
      End If
      ' The dialog's results are read before Dispose. A form shown with ShowDialog is not disposed
      ' when it closes.
      Frm.Close()
      Frm.Dispose()
   End Sub
   Private Sub MnuDownMc_Click(ByVal sender As System.Object, e As EventArgs)
      Dim Frm As New fm_FormFiltrDowolnyMiesiacRok
      ' The dialog starts at today's month when the period is undefined. Otherwise it starts at
      ' the month of the current end date.
      If LDataNieokreslona = True Then
         Frm.WybranyMiesiac = Today
      Else
         Frm.WybranyMiesiac = Me.LDataDo
      End If
      Frm.InitForm(True)
      Frm.ShowDialog()
      If Frm.CzyOK = True Then
         LDataOd = New DateTime(Frm.WybranyMiesiac.Year, Frm.WybranyMiesiac.Month, 1)
         ' Example: choosing April gives 1 April to 1 May minus one day = 30 April.
         LDataDo = LDataOd.AddMonths(1).AddDays(-1)
         LDataNieokreslona = False
         MenuCheck(MnuDownMc, Frm.NazwaLink)
      End If
      Frm.Close()
      Frm.Dispose()
   End Sub
   Private Sub MnuDownRok_Click(ByVal sender As System.Object, e As EventArgs)
      Dim Frm As New fm_FormFiltrDowolnyMiesiacRok
      If LDataNieokreslona = True Then
         Frm.WybranyMiesiac = Today
      Else
         Frm.WybranyMiesiac = Me.LDataDo
      End If
      Frm.InitForm(False)
      Frm.ShowDialog()
      If Frm.CzyOK = True Then
         LDataOd = New DateTime(Frm.WybranyMiesiac.Year, 1, 1)
         LDataDo = New DateTime(Frm.WybranyMiesiac.Year, 12, 31)
         LDataNieokreslona = False
         MenuCheck(MnuDownRok, Frm.NazwaLink)
      End If
      Frm.Close()
      Frm.Dispose()
   End Sub
   Private Sub MnuDownOkres_Click(ByVal sender As System.Object, e As EventArgs)
      Dim Frm As New fm_FormFiltrDowolnyOkres
      If LDataNieokreslona = False Then
         Frm.DataOd = LDataOd
         Frm.DataDo = LDataDo
      End If
      Frm.InitForm()
      Frm.ShowDialog()
      If Frm.CzyOK = True Then
         LDataOd = Frm.DataOd
         LDataDo = Frm.DataDo
         LDataNieokreslona = False
         MenuCheck(MnuDownOkres, Frm.NazwaLink)
      End If
      Frm.Close()
      Frm.Dispose()
   End Sub
   Private Sub MnuOst30dni_Click(ByVal sender As System.Object, e As EventArgs)
      ' Today minus 30 through today counts both ends, so the span is 31 calendar days. Example:
      ' on 31 March it starts on 1 March.
      LDataOd = Today.AddDays(-30)
      LDataDo = Today
      LDataNieokreslona = False
      MenuCheck(MnuOst30dni, Nothing)
   End Sub
   Private Sub MnuOst60dni_Click(ByVal sender As System.Object, e As EventArgs)
      LDataOd = Today.AddDays(-60)
      LDataDo = Today
      LDataNieokreslona = False
      MenuCheck(MnuOst60dni, Nothing)
   End Sub
   Private Sub MnuOst7dni_Click(ByVal sender As System.Object, e As EventArgs)
      ' Counting both ends this covers 8 calendar days.
      LDataOd = Today.AddDays(-7)
      LDataDo = Today
      LDataNieokreslona = False
      MenuCheck(MnuOst7dni, Nothing)
   End Sub

   Private Sub MnuBiezDzien_Click(ByVal sender As System.Object, e As EventArgs)
      LDataOd = Today
      LDataDo = Today
      LDataNieokreslona = False
      MenuCheck(MnuBiezDzien, Nothing)
   End Sub
   Private Sub MnuBiezTyg_Click(ByVal sender As System.Object, e As EventArgs)
      Dim Dz As Integer
      ' DayOfWeek minus the culture's FirstDayOfWeek gives how many days today lies after the
      ' start of the week. A negative result is wrapped by adding 7. Example: with Monday first
      ' (1) and today Sunday (0), Dz = -1 + 7 = 6, so the week runs from the Monday six days back
      ' to today.
      Dz = CInt(Today.DayOfWeek - Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek)
      If Dz < 0 Then Dz += 7
      LDataOd = Today.AddDays(-1 * Dz)
      LDataDo = LDataOd.AddDays(6)
      LDataNieokreslona = False
      MenuCheck(MnuBiezTyg, Nothing)
   End Sub
   Private Sub MnuPoprzMc_Click(ByVal sender As System.Object, e As EventArgs)
      Dim LTemp As Date
      ' Going back one month first handles the year change. Example: January 2024 gives December
      ' 2023, so the range is 1-31 December 2023.
      LTemp = Today.AddMonths(-1)
      LDataOd = New Date(LTemp.Year, LTemp.Month, 1)
      LDataDo = LDataOd.AddMonths(1).AddDays(-1)
      LDataNieokreslona = False
      MenuCheck(MnuPoprzMc, Nothing)
   End Sub
   Private Sub MnuBiezMc_Click(ByVal sender As System.Object, e As EventArgs)
      LDataOd = New Date(Today.Year, Today.Month, 1)
      ' Example: in February 2023 the range is 1 February to 1 March minus one day = 28 February.
      LDataDo = LDataOd.AddMonths(1).AddDays(-1)
      LDataNieokreslona = False
      MenuCheck(MnuBiezMc, Nothing)
   End Sub
   Private Sub MnuBiezKw_Click(ByVal sender As System.Object, e As EventArgs)
      Dim LKw As Integer
      ' Integer division maps months to quarters 1-4. Example: August gives (8 - 1) \ 3 + 1 = 3,
      ' so the quarter starts in month 3 * 3 - 2 = 7 and ends on 30 September.
      LKw = (Today.Month - 1) \ 3 + 1
      LDataOd = New Date(Today.Year, LKw * 3 - 2, 1)
      LDataDo = LDataOd.AddMonths(3).AddDays(-1)
      LDataNieokreslona = False
      MenuCheck(MnuBiezKw, Nothing)
   End Sub
   Private Sub MnuBiezRok_Click(ByVal sender As System.Object, e As EventArgs)
      LDataOd = New DateTime(Today.Year, 1, 1)
      LDataDo = New DateTime(Today.Year, 12, 31)
      LDataNieokreslona = False
      MenuCheck(MnuBiezRok, Nothing)
   End Sub

End Class
