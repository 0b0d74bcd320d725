' Lists the customer projects a given employment takes part in, skipping cancelled ones, as small
' ListProject models. The participant query stays an IQueryable, so Entity Framework can embed it
' as a subquery and the whole read runs as one query when GetProjects calls ToList.
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports System.Data.Entity

Namespace CustomerManagement
    Public Class ListProjectsRepository
        Implements IListProjectsRepository

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Private _contextFactory As Func(Of Entities)

        Public Function GetEmploymentProjects(employmentId As Guid) As IList(Of ListProject) Implements IListProjectsRepository.GetEmploymentProjects
            ' The context is set read-only via SetAsReadOnly and its connection is opened
            ' explicitly. The result is materialized before the Using block disposes the context,
            ' so the returned list remains usable. It is empty when the employment has no
            ' participations.
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                Dim projectIDs = (From participant In context.KundenprojektteilnehmerSet
                                  Where participant.BeschäftigungUID = employmentId
                                  Select participant.ProjektUID).AsQueryable
                Return GetProjects(context, Function(project) _
                                                projectIDs.Contains(project.KundenprojektUID) _
                                                AndAlso Not project.Storniert)
            End Using
        End Function

        ''' <summary>
        ''' The filter is an expression, not a delegate, so it is translated to SQL, and the
        ''' projection fetches only the four mapped columns.
        ''' </summary>
        Private Shared Function GetProjects(context As Entities,
                                            query As Expressions.Expression(Of Func(Of Kundenprojekte, Boolean))) _
                                            As List(Of ListProject)
            Return context.KundenprojekteSet.Where(query) _
                          .Select(Function(project) _
                                      New ListProject With {
                                              .Color = project.Farbe,
                                              .Name = project.Bezeichnung,
                                              .ProjectUID = project.KundenprojektUID,
                                              .SortId = project.SortId
                                      }).ToList
        End Function

    End Class
End Namespace
