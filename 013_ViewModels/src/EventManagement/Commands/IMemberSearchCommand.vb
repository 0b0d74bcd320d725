' Searches four pools of possible event members: customer contacts, employments, family members
' and foreign members. Every search takes a first and a last name, and the employment search also
' filters by business and department strings. Each returns add-member search results.
Imports Models.Events
Imports Models.Events.Search

Namespace EventManagement.Commands
    Public Interface IMemberSearchCommand

        Function SearchCustomersContacts(firstName As String, lastName As String) As IEnumerable(Of AddMemberSearchResult)

        Function SearchEmployments(firstName As String, lastName As String, business As String, department As String) As IEnumerable(Of AddMemberSearchResult)

        Function SearchFamilyMembers(firstName As String, lastName As String) As IEnumerable(Of AddMemberSearchResult)

        Function SearchForeignMembers(firstName As String, lastName As String) As IEnumerable(Of AddMemberSearchResult)

    End Interface
End Namespace
