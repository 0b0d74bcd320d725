Imports System.Linq
Imports System
Imports System.Collections.Generic
Imports Models.Common
Namespace Employees
  ''' <summary>
  ''' Klasse welche einen Fehlzeitantrag (Absence Request) wieder gibt
  ''' </summary>
  Public Class AbsenceRequest

    ''' <summary>
    ''' von Tag
    ''' </summary>
    Public Property From As Date
    ''' <summary>
    ''' bis Tag
    ''' </summary>
    Public Property Until As Date
    ''' <summary>
    ''' Beschäftigung Id
    ''' </summary>
    Public Property EmploymentId As Guid
    ''' <summary>
    '''  welche Id der Fehlzeit
    ''' </summary>
    Public Property AbsenceReasonId As Guid
    ''' <summary>
    ''' welch Zeitkontofaktor 
    ''' </summary>
    Public Property AbsenceReasonTimeAccountFactor As Double
    ''' <summary>
    ''' Notiz
    ''' </summary>
    Public Property Note As String

    ''' <summary>
    ''' und für die einzelnen Werktage entspechend
    ''' Flag gesetzt sind
    ''' </summary>
    Public Property AddOnMondays As Boolean = True
    ''' <summary>
    ''' Defaults take Monday to Friday only; weekends and holidays must be switched on.
    ''' </summary>
    Public Property AddOnTuesdays As Boolean = True
    Public Property AddOnWednesdays As Boolean = True
    Public Property AddOnThursdays As Boolean = True
    Public Property AddOnFridays As Boolean = True
    Public Property AddOnSaturdays As Boolean
    Public Property AddOnSundays As Boolean
    Public Property AddOnSpecialDays As Boolean

    ''' <summary>
    ''' gibt die Tage zurück, welche nach Anwendung der Selection
    ''' als Fehlzeit übernommen werden sollen 
    ''' </summary>
    ''' <param name="holidays">Auflistung mit allen Feiertagen</param>
    ''' <returns></returns>
    Public Function GetDays(holidays As IEnumerable(Of Holiday)) As IEnumerable(Of Date)

      ' Nothing is treated as no holidays, so every day then follows its weekday flag.
      holidays = If(holidays, New Holiday() {})
      Dim _list As New List(Of Date)

      Dim Day As Date = Me.From
      ' Both ends are included; From after Until yields an empty list.
      While Day <= Me.Until
        ' Runs the holiday query once for each day, so a lazy sequence is enumerated again per
        ' day.
        Dim IsSpecialDay As Boolean = holidays.Where(Function(s) s.Day = Day).Any

        If MustAddDay(Day, IsSpecialDay) Then
          _list.Add(Day)
        End If

        Day = Day.AddDays(1)
      End While

      Return _list
    End Function

    Private Function MustAddDay(_day As Date, isSpecialDay As Boolean) As Boolean
      Dim Valid As Boolean = False

      Select Case _day.DayOfWeek
        Case DayOfWeek.Friday : Valid = AddOnFridays
        Case DayOfWeek.Monday : Valid = AddOnMondays
        Case DayOfWeek.Saturday : Valid = AddOnSaturdays
        Case DayOfWeek.Sunday : Valid = AddOnSundays
        Case DayOfWeek.Thursday : Valid = AddOnThursdays
        Case DayOfWeek.Tuesday : Valid = AddOnTuesdays
        Case DayOfWeek.Wednesday : Valid = AddOnWednesdays
      End Select

      ' A holiday ignores its weekday flag: it is added only when AddOnSpecialDays is set, even on
      ' a Saturday with AddOnSaturdays off. With the defaults, Friday to Monday where Monday is a
      ' holiday yields only Friday.
      Valid = If(isSpecialDay, AddOnSpecialDays, Valid)

      Return Valid
    End Function

  End Class
End Namespace
