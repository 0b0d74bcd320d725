' Returns the ids to compare for an employment: the employment id itself, followed by each
' distinct team it is assigned to, read through a new context per call.
Option Strict On
Option Explicit On

Imports Lorvator.DataModels.HumanResources

Namespace Pins
    Public Class GetEmploymentComparissonIdsCommand
        Implements ViewModels.Pins.IGetEmploymentComparissonIdsCommand
        Private _contextFactory As Func(Of Entities)

        Public Sub New(ContextFactory As Func(Of Entities))
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub

        Public Function GetEmploymentComparissonIds(employment As Guid) As IEnumerable(Of Guid) Implements ViewModels.Pins.IGetEmploymentComparissonIdsCommand.GetEmploymentComparissonIds
            Using context = _contextFactory.Invoke()
                Dim result = New List(Of Guid) From {employment}
                ' AddRange enumerates the query while the context is still open; with no team
                ' assignments the result holds only the employment id.
                result.AddRange(context.ADR_TeamZuordnungenSet.Where(Function(s) s.BeschäftigungUID = employment).Select(Function(s) s.TeamUID).Distinct())
                Return result
            End Using
        End Function
    End Class
End Namespace
