''' <summary>
''' Typy wyliczeniowe
''' </summary>
Public Enum enumWyborDatyOkresy
  ''' <summary>
  ''' An unassigned variable of this type holds 0, which reads as Nieokreslony, never BrakWyboru.
  ''' Values are fixed explicitly and not in menu order (Ostatnie60Dni is 11), so new members should
  ''' take the next free number.
  ''' </summary>
  BrakWyboru = -1

  ''' <summary>
  ''' Nieokreślony
  ''' </summary>
  Nieokreslony = 0

  ''' <summary>
  ''' bieżący dzień
  ''' </summary>
  BiezacyDzien = 1

  ''' <summary>
  ''' bieżący tydzień
  ''' </summary>
  BiezacyTydzien = 2

  ''' <summary>
  ''' bieżący miesiąc
  ''' </summary>
  BiezacyMiesiac = 3

  ''' <summary>
  ''' bieżący kwartał
  ''' </summary>
  BiezacyKwartal = 4

  ''' <summary>
  ''' bieżący rok
  ''' </summary>
  BiezacyRok = 5

  ''' <summary>
  ''' 7 ostatnich dni
  ''' </summary>
  Ostatnie7Dni = 6

  ''' <summary>
  ''' 30 ostatnich dni
  ''' </summary>
  Ostatnie30Dni = 7

  ''' <summary>
  ''' wybrany miesiąc
  ''' </summary>
  DowolnyMiesiac = 8

  ''' <summary>
  ''' wybrany Rok
  ''' </summary>
  DowolnyRok = 9

  ''' <summary>
  ''' wybrany okres
  ''' </summary>
  DowolnyOkres = 10

  ''' <summary>
  ''' 60 ostatnich dni
  ''' </summary>
  Ostatnie60Dni = 11

  ''' <summary>
  ''' Poprzedni miesiąc
  ''' </summary>
  PoprzedniMiesiac = 12

  ''' <summary>
  ''' Dowolny wybrany dzień
  ''' </summary>
  DowolnyDzien = 13

End Enum
