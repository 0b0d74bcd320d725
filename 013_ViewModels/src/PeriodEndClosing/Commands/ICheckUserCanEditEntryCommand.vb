' Declares three permission checks that take the same arguments: day, business, department and
' user role Guids. Each returns a Boolean, one for worktimes, one for absences and one for other
' entries. Keeping the argument lists identical lets callers route one context to any of the
' three.
Namespace PeriodEndClosing.Commands
Public Interface ICheckUserCanEditEntryCommand

    Function CanEditWorktime(ByVal day As Date, ByVal businessId As Guid, ByVal departmentId As Guid, userroleId As Guid) As Boolean

    Function CanEditAbsence(ByVal day As Date, ByVal businessId As Guid, ByVal departmentId As Guid, userroleId As Guid) As Boolean

    Function CanEditOther(ByVal day As Date, ByVal businessId As Guid, ByVal departmentId As Guid, userroleId As Guid) As Boolean

End Interface
End Namespace
