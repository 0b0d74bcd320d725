Option Strict On
Option Explicit On

Namespace Employees
    ''' <summary>
    ''' Required time and pre-planned absence of one employee for one day, given both in days and in
    ''' hours. Nothing here derives one unit from the other.
    ''' </summary>
    Public Class RequiredTime

        ''' <summary>
        ''' Anzahl der vorgeplanten Abwesenheit in Tagen
        ''' </summary>
        Public Property AbsenceSpecificationDays As Double

        ''' <summary>
        ''' Anzahl der vorgeplanten Abwesenheit in Stunden
        ''' </summary>
        Public Property AbsenceSpecificationHours As Double

        ''' <summary>
        ''' Tag für den die notwendige Zeit beschrieben wird.
        ''' </summary>
        Public Property Day As Date

        ''' <summary>
        ''' Eindeutiger Indentifikator des Mitarbeiters
        ''' </summary>
        Public Property EmploymentUID As Guid

        ''' <summary>
        ''' Soll-Zeit in Tagen
        ''' </summary>
        Public Property RequiredDays As Double

        ''' <summary>
        ''' Soll-Zeit in Stunden
        ''' </summary>
        Public Property RequiredHours As Double
    End Class
End Namespace
