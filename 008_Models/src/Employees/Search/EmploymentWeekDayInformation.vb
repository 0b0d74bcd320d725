Imports System
Imports System.Collections.Generic
Imports Models.Employees.Search
Namespace Employees.Search
  ''' <summary>
  ''' Klasse welcher die Beschäftigung und die Kalenderwoche übergreifende
  ''' Informationen über einen Tag beinhaltete
  ''' </summary>
  Public Class EmploymentWeekDayInformation

    ''' <summary>
    ''' True only when every bit of typ is set in Infos, so a combined value needs all of its flags.
    ''' </summary>
    Public Function HasInfo(typ As EmploymentWeekDayInformationTyp) As Boolean
      Return (typ And Infos) = typ
    End Function

    ''' <summary>
    ''' Beschäftigung Id
    ''' </summary>
    Public Property EmploymentId As Guid

    ''' <summary>
    ''' an diesem Tag
    ''' </summary>
    Public Property Day As Date

    ''' <summary>
    ''' gibt den Wochentag des Tages zurück
    ''' </summary>
    Public ReadOnly Property WeekDay As DayOfWeek
      Get
        Return Day.DayOfWeek
      End Get
    End Property

    ''' <summary>
    ''' welche Informationen sind hinterlegt
    ''' </summary>
    Public Property Infos As EmploymentWeekDayInformationTyp

    Private _worktime As WorktimeInfo
    ''' <summary>
    ''' Informationen zur Arbeitszeit
    ''' </summary>
    Public Property Worktime As WorktimeInfo
      Get
        Return _worktime
      End Get
      Set(value As WorktimeInfo)
        ' The guard means the Nothing branch only runs when a non-null value is replaced, whose
        ' flag the earlier set turned on; Xor then clears it, as long as Infos is not set on its
        ' own.
        If Not Object.Equals(value, _worktime) Then
          _worktime = value

          If value IsNot Nothing Then
            Infos = Infos Or EmploymentWeekDayInformationTyp.Worktime
          Else
            Infos = Infos Xor EmploymentWeekDayInformationTyp.Worktime
          End If

        End If
      End Set
    End Property

    Private _plan As PlanInfo

    ''' <summary>
    ''' Informationen zur Planzeit
    ''' </summary>
    Public Property Plan As PlanInfo
      Get
        Return _plan
      End Get
      Set(value As PlanInfo)
        ' Same flag handling as Worktime: setting a value sets the Plan flag, clearing it removes
        ' the flag.
        If Not Object.Equals(_plan, value) Then
          _plan = value

          If value IsNot Nothing Then
            Infos = Infos Or EmploymentWeekDayInformationTyp.Plan
          Else
            Infos = Infos Xor EmploymentWeekDayInformationTyp.Plan
          End If

        End If
      End Set
    End Property

    Private _absence As AbsenceInfo
    ''' <summary>
    ''' Informationen zur abweichenden Zeit
    ''' </summary>
    Public Property Absence As AbsenceInfo
      Get
        Return _absence
      End Get
      Set(value As AbsenceInfo)
        If Not Object.Equals(value, _absence) Then
          _absence = value

          If value IsNot Nothing Then
            Infos = Infos Or EmploymentWeekDayInformationTyp.Absence
          Else
            Infos = Infos Xor EmploymentWeekDayInformationTyp.Absence
          End If

        End If
      End Set
    End Property

    Private _specialDay As SpecialDayInfo

    ''' <summary>
    ''' Informationen zu besonderen Zeit
    ''' </summary>
    Public Property SpecialDay As SpecialDayInfo
      Get
        Return _specialDay
      End Get
      Set(value As SpecialDayInfo)
        If Not Object.Equals(_specialDay, value) Then
          _specialDay = value

          If value IsNot Nothing Then
            Infos = Infos Or EmploymentWeekDayInformationTyp.SpecialDay
          Else
            Infos = Infos Xor EmploymentWeekDayInformationTyp.SpecialDay
          End If

        End If
      End Set
    End Property

    Private _wish As WishInfo

    ''' <summary>
    ''' gibt die Informationen zu einem Wunsch
    ''' </summary>
    Public Property Wish As WishInfo
      Get
        Return _wish
      End Get
      Set(value As WishInfo)
        If Not Object.Equals(_wish, value) Then
          _wish = value

          If value IsNot Nothing Then
            Infos = Infos Or EmploymentWeekDayInformationTyp.Wish
          Else
            Infos = Infos Xor EmploymentWeekDayInformationTyp.Wish
          End If

        End If
      End Set
    End Property

    ''' <summary>
    ''' gibt die Verfügbarkeiten zurück
    ''' </summary>
    Public Property Applicabilities As New List(Of ApplicabilityInfo)

    ''' <summary>
    ''' Klasse welche alle Informationen zur Arbeitszeit hält
    ''' </summary>
    Public Class WorktimeInfo

      Public Property Hours As Double

      Public Property Break As Double

      ''' <summary>
      ''' Rounded to two decimals with midpoints away from zero, e.g. Hours 8.125 and Break 0 give
      ''' 8.13 rather than 8.12.
      ''' </summary>
      Public ReadOnly Property HoursNet As Double
        Get
          Return Math.Round(Hours - Break, 2, MidpointRounding.AwayFromZero)
        End Get
      End Property

    End Class

    ''' <summary>
    ''' Klasse welche alle Informationen zu Planzeiten hält
    ''' </summary>
    Public Class PlanInfo

      Public Property Hours As Double

      Public Property Break As Double

      ''' <summary>
      ''' Same rounding as WorktimeInfo.HoursNet, unlike the unrounded Search.PlanInfo.HoursNet.
      ''' </summary>
      Public ReadOnly Property HoursNet As Double
        Get
          Return Math.Round(Hours - Break, 2, MidpointRounding.AwayFromZero)
        End Get
      End Property

    End Class

    ''' <summary>
    ''' Klasse welche alle Informationen zu Fehlzeiten
    ''' welche nicht kalkulatorisch relvanten sind (nur für Information gedacht)
    ''' </summary>
    Public Class AbsenceInfo

      Public Property Id As Guid

      Public Property ShortName As String

      Public Property Color As Integer

    End Class

    ''' <summary>
    ''' Klasse  welche alle Infomationen zu Sonderzeiten hält
    ''' welche nicht Kalkulatorisch relevant sind (nur für Information gedacht)
    ''' </summary>
    Public Class SpecialDayInfo

      Public Property Id As Guid

      Public Property Name As String

      Public Property Priority As Integer

      Public Property Color As Integer

    End Class

    ''' <summary>
    ''' Klasse welche alle Wunschinformationen hält
    ''' </summary>
    Public Class WishInfo

      Public Property TypeId As Guid

      Public Property TypeShortName As String

      Public Property TypeColor As Integer

      Public Property Note As String

    End Class

    ''' <summary>
    ''' Klasse welche alle Verfügbarkeitsinforamtion wieder gibt
    ''' </summary>
    Public Class ApplicabilityInfo

      Public Property ApplicabilitiyId As Guid
      Public Property BusinessId As Guid
      Public Property DepartmentId As Guid
      Public Property WorkplaceId As Guid
      Public Property ActivityId As Guid
      Public Property Possible As Boolean
      Public Property From As TimeSpan?
      Public Property Until As TimeSpan?

    End Class

  End Class
End Namespace
