' Limits an employment to a business, department, workplace and activity combination, with
' optional validity dates and a note, and tests candidate combinations against that limit.
Namespace Plans.Planning
    Public Class EmploymentApplicability
        Public Property EmploymentId As Guid
        Public Property BusinessId As Guid
        Public Property DepartmentId As Guid
        Public Property WorkplaceId As Guid
        Public Property ActivityId As Guid
        Public Property ValidFrom As Date?
        Public Property ValidUntil As Date?

        ''' <summary>
        ''' If this entry's ActivityId is Guid.Empty, every check passes and any combination
        ''' matches; otherwise all four ids must equal the arguments, so a matching business with a
        ''' different workplace returns False. ValidFrom and ValidUntil are not consulted here.
        ''' </summary>
        Public Function Matches(businessId As Guid, departmentId As Guid, workplaceId As Guid, activityId As Guid) As Boolean
            Dim businessMatches As Boolean = Me.ActivityId = Guid.Empty OrElse Me.BusinessId = businessId
            Dim departmentMatches As Boolean = Me.ActivityId = Guid.Empty OrElse Me.DepartmentId = departmentId
            Dim workplaceMatches As Boolean = Me.ActivityId = Guid.Empty OrElse Me.WorkplaceId = workplaceId
            Dim activityMatches As Boolean = Me.ActivityId = Guid.Empty OrElse Me.ActivityId = activityId
            If Not businessMatches Then Return False
            If Not departmentMatches Then Return False
            If Not workplaceMatches Then Return False
            If Not activityMatches Then Return False
            Return True
        End Function
        Public Property Note As String

    End Class
End Namespace
