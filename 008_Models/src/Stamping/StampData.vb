' Describes an employee's current stamping situation: the running activity, when work and break
' started, the planned shift, and the workplace, business and department names. It also lists the
' stamping actions currently allowed, and HasAction checks a single action against that list.
Imports HumanResourcesEnums

Namespace Stamping
Public Class StampData
    Public Property Activity As Organization.Activity
    Public Property WorkStartedAt As DateTime?
    Public Property BreakStartedAt As DateTime?
    Public Property LogincodeType As LoginCodeArt

    Public Property EmploymentUID As Guid
    Public Property Foto As Byte()
    Public Property Nickname As String

    Public Property PlanStart As DateTime?
    Public Property PlanEnd As DateTime?
    Public Property PlanHours As Double
    Public Property PlanBreak As Double
    Public Property PlanUID As Guid?
    Public Property PlanNote As String

    Public Property PossibleActions As IEnumerable(Of StampingActions)

    Public Property TimeUID As Guid?
    Public Property WorkplaceUID As Guid
    Public Property WorkplaceName As String
    Public Property BusinessUID As Guid
    Public Property BusinessName As String
    Public Property DepartmentUID As Guid
    Public Property DepartmentName As String

    ''' <summary>
    ''' Returns False instead of failing when PossibleActions is Nothing. Otherwise it scans the
    ''' sequence for a matching action.
    ''' </summary>
    Public Function HasAction(action As StampingActions) As Boolean
        Return PossibleActions IsNot Nothing AndAlso PossibleActions.Contains(action)
    End Function
End Class
End Namespace
