Imports System
Namespace Employees
  ''' <summary>
  ''' Klasse welcher eine Fehlzeitbegründung wieder gibt
  ''' </summary>
  Public Class AbsenceReason

    ''' <summary>
    ''' ID der Abweichungsbegründung
    ''' </summary>
    Public Property ReasonId As Guid

    ''' <summary>
    ''' Name 
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' Kurzname
    ''' </summary>
    Public Property Shortname As String

    ''' <summary>
    ''' Farbe
    ''' </summary>
    Public Property Color As Integer

    ''' <summary>
    ''' Zeitkontofaktor
    ''' </summary>
    Public Property TimeAccountsFactor As Double

    ''' <summary>
    ''' Typ
    ''' </summary>
    Public Property Typ As HumanResourcesEnums.FehlgrundTyp

    ''' <summary>
    ''' SortId
    ''' </summary>
    Public Property SortId As Integer

    ''' <summary>
    ''' Gibt an, ob es sich um einen Fehltag handelt
    ''' </summary>
    Public Property AbsenceDays As Double

  End Class
End Namespace
