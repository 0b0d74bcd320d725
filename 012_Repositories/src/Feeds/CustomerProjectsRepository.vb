' Serves read-only lookups of customer projects from Entity Framework contexts created by a
' factory. Each public call creates its own context and starts from the shared projection in
' GetProjects. It then applies a filter and materializes the result before the Using block
' disposes the context, so no context outlives a call.
Imports Lorvator.DataModels.HumanResources
Imports Models.Feeds
Imports Models.Repositories
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Feeds

    ''' <summary>
    ''' Repository for customerProjects
    ''' </summary>
    Public Class CustomerProjectsRepository
        Implements IGenericReadOnlyRepository(Of CustomerProject, Guid)

        ''' <summary>
        ''' Invoked once per read; the repository keeps no context between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Creates a repository for customerProjects using context creation method.
        ''' </summary>
        ''' <param name="contextFactory">The method used for creating a context.</param>
        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory

        End Sub

#Region "Public Methods"


        Public Function GetItem(id As Guid) As CustomerProject Implements IGenericReadOnlyRepository(Of CustomerProject, Guid).GetItem

            Using _context As Entities = _contextFactory.Invoke()

                ' FirstOrDefault runs the query while the context is still open and yields Nothing
                ' when no project has that UID.
                Return GetProjects(_context).FirstOrDefault(Function(x) x.CustomerProjectUID = id)

            End Using

        End Function

        Public Function GetItems(query As IQuery(Of CustomerProject)) As IEnumerable(Of CustomerProject) Implements IGenericReadOnlyRepository(Of CustomerProject, Guid).GetItems

            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using Context As Entities = _contextFactory.Invoke()

                ' The caller's expression is appended to the projected IQueryable so Entity
                ' Framework can translate it into SQL; ToList forces execution before the context
                ' is disposed.
                Return GetProjects(Context).Where(query.AsExpression()).ToList()

            End Using

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Maps KundenprojekteSet rows onto CustomerProject with only UID and name, returned
        ''' unexecuted so callers can compose further filters.
        ''' </summary>
        Private Function GetProjects(context As Entities) As IQueryable(Of CustomerProject)

            Return context.KundenprojekteSet.Select(Function(project) New CustomerProject() With {
                .CustomerProjectUID = project.KundenprojektUID,
                .Name = project.Bezeichnung
            })

        End Function

#End Region


    End Class

End Namespace
