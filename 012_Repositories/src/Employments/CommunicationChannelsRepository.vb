Imports Lorvator.DataModels.HumanResources
Imports Models.Employments

Namespace Employments
    ''' <summary>
    ''' The two e-mail addresses of the employee of each employment.
    ''' </summary>
    Public Class CommunicationChannelsRepository
        Implements IEmploymentCommunicationChannelsRepository

        ''' <summary>
        ''' Each public call invokes this factory for a new context and disposes it at the end of
        ''' that call, so no context lives between calls.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetCommunicationChannels(employmentIds As IEnumerable(Of Guid)) As IList(Of EmploymentCommunicationChannels) Implements IEmploymentCommunicationChannelsRepository.GetCommunicationChannels
            ' A null id list acts as an empty one and yields an empty result.
            Dim ids = If(employmentIds, {}).ToList()
            Using context = _contextFactory.Invoke()
                ' The inner join leaves out employments whose employee row is missing, and ids
                ' without a match are absent, so the result can be shorter than the input. A
                ' repeated id still gives one row per employment, since the ids only filter.
                Return (From employment In context.ADR_BeschäftigungenSet
                        Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                        Where ids.Contains(employment.BeschäftigungUID)
                        Select New EmploymentCommunicationChannels With {.EmploymentId = employment.BeschäftigungUID, .Email1 = employee.Email, .Email2 = employee.Email2}).ToList()
            End Using
        End Function
    End Class
End Namespace
