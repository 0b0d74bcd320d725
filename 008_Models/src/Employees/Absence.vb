' Records one day of absence for one employment, together with a copy of its reason's attributes,
' the request details and the current state. Its only logic is Month, which is derived from Day.
Imports HumanResourcesEnums

Namespace Employees
''' <summary>
''' Fehlzeit eines Mitarbeiters
''' </summary>
Public Class Absence

    Public Property AbsenceUID() As Guid
    Public Property EmploymentUID() As Guid
    Public Property EmploymentName() As String

    Public Property Day() As DateTime
    ''' <summary>
    ''' Computed from Day on every read, so it cannot drift from it; a Day in March gives 3.
    ''' </summary>
    Public ReadOnly Property Month As Integer
        Get
            Return Day.Month
        End Get
    End Property
    Public Property State() As FehlzeitenStatus
    Public Property ReasonUID() As Guid
    Public Property ReasonAbsenceDays() As Double
    Public Property ReasonColor() As Integer
    Public Property ReasonShortname() As String
    Public Property ReasonName() As String
    Public Property ReasonTimeAccountsFactor() As Double
    Public Property ReasonType() As FehlgrundTyp

    Public Property RequestAt() As DateTime
    Public Property RequestNote() As String
    Public Property StateSetAt() As DateTime?
    Public Property StateNote() As String

    Public Property GroupUID() As Guid

End Class
End Namespace
