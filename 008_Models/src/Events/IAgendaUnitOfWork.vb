Imports Models.Common
Imports Models.TaskManagement
Imports Models.TaskManagement.Documents
Imports Models.TaskManagement.Tags

Namespace Events
    ''' <summary>
    ''' Agenda unit of work: tops together with their documents, tasks, visibilities, business cases
    ''' and tags.
    ''' </summary>
    Public Interface IAgendaUnitOfWork

        ''' <summary>
        ''' The repository to handle TOP's
        ''' </summary>
        ReadOnly Property Tops() As IAgendaRepository

        ''' <summary>
        ''' The repository to handle documents
        ''' </summary>
        ReadOnly Property Documents() As IDocumentsRepository

        ''' <summary>
        ''' The repository to handle aufgaben
        ''' </summary>
        ReadOnly Property Tasks() As ITasksRepository

        ''' <summary>
        ''' The repository to handle visibilities
        ''' </summary>
        ReadOnly Property Visibilities() As IVisibilitiesRepository

        ''' <summary>
        ''' The repository to handle BusinessCases
        ''' </summary>
        ReadOnly Property BusinessCases() As IBusinessCasesRepository

        ''' <summary>
        ''' The repository to handle Tags
        ''' </summary>
        ReadOnly Property Tags() As TaskManagement.Tags.ITagsRepository

        ''' <summary>
        ''' ClearChanges and SaveChanges act on the whole unit, not on a single repository.
        ''' </summary>
        Sub ClearChanges()

        Sub SaveChanges()
    End Interface
End Namespace
