Imports Lorvator.HumanResources
Imports Lorvator.DataModels
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources

Namespace MeetingManagement
    <RepositoryComponent>
    Public Class MeetingReservationsRepository
        Implements IMeetingReservationsRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(ContextFactory As Func(Of Entities))
            ' Rejects a missing factory at construction, so the error appears here rather than
            ' when a context is first needed.
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub
    End Class
End Namespace
