' Full unit of work for task editing. It combines IRepository, the documents unit of work and
' IFlatTaskUnitOfWork, and adds project, customer, sprint, tag, template, team, view, reminder and
' read-mark repositories. Actions, Categories, States and VersionInfo repeat names from
' IFlatTaskUnitOfWork. The same repository types also appear under other names, such as
' MeetingLinks beside Meetings and HistoryEntries beside History, so a caller can reach one
' repository type through two properties.
Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface zur Bereitstellung einer Unit of Work für Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITaskUnitOfWork
        Inherits IRepository
        Inherits Documents.IDocumentsUnitOfWork
        Inherits IFlatTaskUnitOfWork

        ReadOnly Property Actions As ITaskActionsRepository
        ReadOnly Property Categories As Common.ICategoriesRepository
        ''' <summary>
        ''' CustomerProjects can only be read, through a generic read-only repository keyed by Guid.
        ''' </summary>
        ReadOnly Property CustomerProjects As Repositories.IGenericReadOnlyRepository(Of Feeds.CustomerProject, Guid)
        ReadOnly Property Customers As CustomerManagement.ICustomerListRepository
        ReadOnly Property HistoryEntries As ITaskHistoryEntriesRepository
        ReadOnly Property MeetingLinks As ITaskMeetingsRepository
        ReadOnly Property Notes As Notes.INotesRepository
        ReadOnly Property ProjectRights As IProjectRightsRepository
        ReadOnly Property TaskFolders As ITaskFoldersRepository
        ReadOnly Property ReadMarks As Common.IReadMarksRepository
        ReadOnly Property Reminders As Common.IRemindersRepository
        ReadOnly Property Sprints As ISprintsRepository
        ''' <summary>
        ''' This resolves to TaskManagement.ITagsRepository, which is marked Obsolete and returns
        ''' TagData, not to TaskManagement.Tags.ITagsRepository.
        ''' </summary>
        ReadOnly Property Tags As ITagsRepository
        ReadOnly Property Tasks As ITasksRepository
        ReadOnly Property TaskTemplateActions As Repositories.IGenericRepository(Of TaskTemplateAction)
        ReadOnly Property TaskTemplates As Repositories.IGenericRepository(Of TaskTemplate)
        ReadOnly Property TaskTemplateVisibilities As Repositories.IGenericRepository(Of Common.Visibility)
        ReadOnly Property VersionInfo As IVersionInfoRepository
        ReadOnly Property Views As Common.IViewsRepository
        ReadOnly Property TaskContext As ITaskContextsRepository
        ReadOnly Property Teams As Repositories.IGenericRepository(Of Organization.Team)

        ReadOnly Property States As Common.IStatesRepository
        ReadOnly Property Types As Common.ITypesRepository

    End Interface

End Namespace
