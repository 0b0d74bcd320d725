' Builds the visibility inputs for an event search from the search parameters, and returns Nothing
' when the user's employment is not known.
Imports ExtensionMethods
Imports System.Runtime.CompilerServices
Imports Models.Enums
Imports Models.Events
Imports HumanResources

Namespace Events
Partial Public Class EventsRepository


    Partial Private Class EventSearchQueries
        Public Class VisibilityQueryParameters
            Public Property EmploymentId As Guid
            Public Property BusinessIds As IEnumerable(Of Guid)
            Public Property DepartmentIds As IEnumerable(Of Guid)
            Public Shared Function FromEventSearchParameters(parameters As Models.Events.Search.EventSearchParameters) As VisibilityQueryParameters
                ' A Nothing parameters object and an unset UserEmploymentId both give Nothing
                ' rather than an empty instance, so callers must check for Nothing.
                If parameters Is Nothing OrElse Not parameters.UserEmploymentId.HasValue Then
                    Return Nothing
                End If
                ' The id collections are assigned as they are, so a Nothing collection on the
                ' search parameters stays Nothing here.
                Return New VisibilityQueryParameters With {
                    .BusinessIds = parameters.BusinessIds,
                    .DepartmentIds = parameters.DepartmentIds,
                    .EmploymentId = parameters.UserEmploymentId.Value
                }
            End Function
        End Class
    End Class

End Class
End Namespace
