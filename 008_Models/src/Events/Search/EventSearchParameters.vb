Namespace Events.Search
''' <summary>
''' Carries search criteria only and sets no defaults, so the ID collections start as Nothing and
''' the date properties as DateTime.MinValue until a caller assigns them.
''' </summary>
Public Class EventSearchParameters

    Public Property IncludePreparing As Boolean
    Public Property Day As DateTime
    Public Property UseTimeRange As Boolean
    ''' <summary>
    ''' Nothing here checks that SearchRangeFrom precedes SearchRangeUntil.
    ''' </summary>
    Public Property SearchRangeFrom As DateTime
    Public Property SearchRangeUntil As DateTime
    Public Property SearchText As String

    ''' <summary>
    ''' Nullable, so Nothing is a separate state from Guid.Empty.
    ''' </summary>
    Public Property UserEmploymentId As Guid?

    Public Property BusinessIds As IEnumerable(Of Guid)
    Public Property DepartmentIds As IEnumerable(Of Guid)

End Class
End Namespace
