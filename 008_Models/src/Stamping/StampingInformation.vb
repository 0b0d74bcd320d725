' Bundles the input for one stamping action: the action itself, who stamps at which workplace and
' terminal, and optional references to a time, a parent time and a plan.
Namespace Stamping
Public Class StampingInformation
    Public Property Action As StampingActions

    Public Property ActivityUID As Guid
    Public Property EmploymentUID As Guid
    Public Property Note As String

    Public Property ParentTimeUID As Guid?
    Public Property PlanUID As Guid?
    Public Property State As Integer

    Public Property TerminalUID As Guid
    Public Property TimeUID As Nullable(Of Guid)
    Public Property UserUID As Guid
    Public Property WorkplaceUID As Guid

End Class
End Namespace
