' Resolves display names for many kinds of objects from nullable Guid ids, with one method per
' kind and a String result for each.
Namespace Common.Commands
    Public Interface IGetObjectNameCommand

        ''' <summary>
        ''' Every id is a Guid?, so a caller can pass an unset reference straight through; the
        ''' implementation decides what a Nothing id yields.
        ''' </summary>
        Function GetCustomerName(ByVal id As Guid?) As String

        Function GetCustomerProjectName(ByVal id As Guid?) As String

        Function GetCustomerAddressName(ByVal id As Guid?) As String

        Function GetContactName(ByVal id As Guid?) As String

        Function GetEventName(ByVal id As Guid?) As String

        Function GetMeetingName(ByVal id As Guid?) As String

        ''' <summary>
        ''' This method and the next take an employment id rather than an object id of their own
        ''' kind, and return a short name and a full name respectively.
        ''' </summary>
        Function GetEmployeeShortname(ByVal employmentId As Guid?) As String

        Function GetEmployeeName(ByVal employmentId As Guid?) As String

        Function GetTaskName(ByVal id As Guid?) As String

        Function GetLocationName(ByVal id As Guid?) As String

        Function GetBusinessName(ByVal id As Guid?) As String

        Function GetDepartmentName(ByVal id As Guid?) As String

        Function GetCategoryName(ByVal id As Guid?) As String

        Function GetGroupName(ByVal id As Guid?) As String

        Function GetSprintName(ByVal id As Guid?) As String

    End Interface
End Namespace
