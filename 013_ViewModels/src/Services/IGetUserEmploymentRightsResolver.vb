' Returns businesses, companies and departments together, as one named tuple of Guid sequences.
Imports System.Collections.Generic

Namespace Services
    Public Interface IGetUserEmploymentRightsResolver
        Function GetRights() As (Businesses As IEnumerable(Of Guid), Companies As IEnumerable(Of Guid), Departments As IEnumerable(Of Guid))
    End Interface
End Namespace
