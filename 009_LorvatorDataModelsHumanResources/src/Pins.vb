Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Entity for a note pinned to a board; PinUID is the key through the Key attribute.
''' </summary>
Public Class Pins

  <Key>
  Public Property PinUID As Guid

  Public Property ErstellerUID As Guid

  Public Property StatusUID As Guid?


  ''' <summary>
  ''' 0 = Pinwall des Betriebes.
  ''' 1 = Pinwall des Persönlichen Bereichs.
  ''' </summary>
  Public Property EmpfängerTyp As Integer

  ''' <summary>
  ''' ADR_Betrieb//FST_Abteilung//STL_Benutzer
  ''' </summary>
  Public Property EmpfängerUID As Guid?


  ''' <summary>
  ''' Mapped to a SQL date column, so the time of day is not stored and reads back as midnight.
  ''' </summary>
  <Column(TypeName:="date")>
  Public Property ErstelltAm As DateTime


  ''' <summary>
  ''' 0 = Dokument//PDF
  ''' 1 = Aufgabe/Kontrolle
  ''' </summary>
  Public Property LinkTyp As Integer

  ''' <summary>
  ''' Not nullable, unlike StatusUID and TypUID; what it points to depends on LinkTyp.
  ''' </summary>
  Public Property LinkUID As Guid


  ''' <summary>
  ''' bis 4096 Zeichen
  ''' </summary>
  Public Property Notiz As String


  ''' <summary>
  ''' 0 = niedrig
  ''' 1 = mittel
  ''' 2 = hoch
  ''' </summary>
  Public Property Priorität As Integer

  Public Property SortId As Integer


  ''' <summary>
  ''' <para>Beginn der geplanten Ausführung zu einem Termin.</para>
  ''' </summary>
  Public Property Start As Date


  ''' <summary>
  ''' <para>Ende der geplanten Ausführung zu einem Termin.</para>
  ''' </summary>
  Public Property Ende As Date?


  ''' <summary>
  ''' <para>Bestimmt den Standard-Tab, der zu einem Pin geöffnet werden soll.</para>
  ''' </summary>
  ''' <remarks>
  ''' 0 = Aktivität
  ''' 1 = Notiz
  ''' 2 = Anhänge</remarks>
  Public Property Standardaktion As Integer

  ''' <summary>
  ''' bis 512 Zeichen
  ''' </summary>
  Public Property Titel As String


  Public Property TypUID As Guid?


  'Navigation
  Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

  ''' <summary>
  ''' Overridable so Entity Framework can lazy-load it through a proxy; the other navigations here
  ''' work the same way.
  ''' </summary>
  Public Overridable Property Statuswerte As Statuswerte

  Public Overridable Property Typen As Typen

End Class
