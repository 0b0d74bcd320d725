' Selects a full assignment chain of business, department, workplace and activity, and returns it
' as one four-item Tuple in that order.
Imports Models.Assignment

Namespace Assignments.Commands
    Public Interface ISelectFullAssignmentCommand

        ''' <summary>
        ''' Each flag says whether an empty Guid is accepted at its own level, and the flags follow
        ''' the same order as the ids and the tuple items.
        ''' </summary>
        Function GetAssignment(emptyBusinessGuidOk As Boolean,
                               emptyDepartmentGuidOk As Boolean,
                               emptyWorkplaceGuidOk As Boolean,
                               emptyActivityGuidOk As Boolean,
                               businessId As Guid,
                               departmentId As Guid,
                               workplaceId As Guid,
                               activityId As Guid) As Tuple(Of Business, Department, Workplace, Activity)
        ''' <summary>
        ''' Takes only the four ids and no empty-Guid flags, yet returns the same four-item tuple
        ''' shape.
        ''' </summary>
        Function GetAssignmentFromAll(businessId As Guid, departmentId As Guid, workplaceId As Guid, activityId As Guid) As Tuple(Of Business, Department, Workplace, Activity)

    End Interface
End Namespace
