' Groups the task-management repositories, together with nested units of work for documents and
' simple lists, behind one object that can either commit on its own or take part in a larger save.
' The constructor gives each repository and nested unit the same context factory. The
' parameterless SaveChanges creates a context, stages each saving member into it through the
' context overload, commits once and then clears. The context overload only stages, leaving the
' commit and the clearing to its caller, as EventsUnitOfWork does. Properties return the instances
' built in the constructor, several of them under members of more than one interface.
Imports System.Data.Entity
Imports System.Threading
Imports Models.Common
Imports Models.Documents
Imports Models.Feeds
Imports Models.Notes
Imports Models.Projects
Imports Models.Repositories
Imports Models.Sales
Imports Models.TaskManagement
Imports HumanResourcesEntities = Lorvator.DataModels.HumanResources.Entities

Namespace TaskManagement

  ''' <summary> A single context task unit of work with multiple repositories. </summary>
  Public Class TaskUnitOfWork
    Implements ITaskUnitOfWork

    ''' <summary>
    ''' Only 20 of these fields take part in saving and clearing. The rest, including the concrete
    ''' _projectRights and _tags, are only handed out through properties, so changes made through
    ''' them are not written by this class.
    ''' </summary>
    Private ReadOnly _actions As TaskActionsRepository
    Private ReadOnly _attachments As Documents.AttachmentsRepository
    Private ReadOnly _businesses As Models.Assignment.IBusinessesRepository
    Private ReadOnly _categories As ICategoriesRepository
    Private ReadOnly _customerProjects As IGenericReadOnlyRepository(Of CustomerProject, Guid)
    Private ReadOnly _customers As Models.CustomerManagement.ICustomerListRepository
    Private ReadOnly _employments As Models.EmployeePortal.IEmploymentsRepository
    Private ReadOnly _departments As Models.Assignment.IDepartmentsRepository
    ''' <summary>
    ''' Nested unit of work. Both SaveChanges(context) and ClearChanges forward to it, so its
    ''' repositories write into the same context and are reset together with this class.
    ''' </summary>
    Private ReadOnly _documents As Documents.DocumentsUnitOfWork
    Private ReadOnly _groups As Models.Common.IGroupsRepository
    Private ReadOnly _historyEntries As HistoryEntriesRepository
    Private ReadOnly _meetingsLinks As MeetingLinksRepository
    Private ReadOnly _notes As Common.NotesRepository
    Private ReadOnly _projectRights As ProjectRightsRepository
    Private ReadOnly _projects As FoldersRepository
    Private ReadOnly _readMarks As Common.ReadMarksRepository
    Private ReadOnly _reminders As Common.RemindersRepository
    Private ReadOnly _remindings As Remindings.RemindingsRepository
    Private ReadOnly _sprints As ISprintsRepository
    Private ReadOnly _state As IStatesRepository
    Private ReadOnly _tags As TagsRepository
    Private ReadOnly _taskContext As TaskContextsRepository
    Private ReadOnly _tasks As TasksRepository
    Private ReadOnly _taskTemplateActions As TaskTemplateActionsRepository
    Private ReadOnly _taskTemplates As TaskTemplatesRepository
    Private ReadOnly _templateVisibilities As TaskTemplateVisibilitiesRepository
    Private ReadOnly _teams As IGenericRepository(Of Models.Organization.Team)
    ''' <summary>
    ''' Reached only through ITreeListUnitOfWork.Employments, because the property that returns it
    ''' is private.
    ''' </summary>
    Private ReadOnly _treeEmployments As Models.Feeds.IEmploymentsRepository
    Private ReadOnly _treeItems As TreeLists.TreeListItemRepository
    Private ReadOnly _treeLists As TreeLists.TreeListRepository
    Private ReadOnly _types As ITypesRepository
    Private ReadOnly _versionInfo As VersionInfoRepository
    Private ReadOnly _views As Common.ViewsRepository
    ''' <summary>
    ''' Nested unit for simple lists. Like _documents, it is staged into the shared context and
    ''' cleared along with this class.
    ''' </summary>
    Private ReadOnly _simpleList As SimpleList.SimpleListUnitOfWork
    ''' <summary> The context that spans all repositories. </summary>
    Private ReadOnly _contextFactory As Func(Of HumanResourcesEntities)

    ''' <inheritdoc />
    Public ReadOnly Property Actions As ITaskActionsRepository Implements ITaskUnitOfWork.Actions, IFlatTaskUnitOfWork.Actions
      Get
        ' Several properties here back members of both ITaskUnitOfWork and IFlatTaskUnitOfWork,
        ' sometimes under different names such as History, Meetings, NotesRepository and
        ' TaskRepository. Both interfaces therefore share one instance and its pending changes.
        Return _actions
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Attachments As Models.Documents.IAttachmentsRepository Implements ITaskUnitOfWork.Attachments
      Get
        Return _attachments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Categories As ICategoriesRepository Implements ITaskUnitOfWork.Categories, IFlatTaskUnitOfWork.Categories, Models.Documents.IDocumentsUnitOfWork.Categorys
      Get
        ' One CategoriesRepository answers three interface members, including
        ' IDocumentsUnitOfWork.Categorys.
        Return _categories
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property CustomerProjects As IGenericReadOnlyRepository(Of CustomerProject, Guid) Implements ITaskUnitOfWork.CustomerProjects
      Get
        Return _customerProjects
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Customers As Models.CustomerManagement.ICustomerListRepository Implements ITaskUnitOfWork.Customers
      Get
        Return _customers
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements ITaskUnitOfWork.Groups
      Get
        Return _groups
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property HistoryEntries As ITaskHistoryEntriesRepository Implements ITaskUnitOfWork.HistoryEntries, IFlatTaskUnitOfWork.History
      Get
        Return _historyEntries
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property MeetingLinks As ITaskMeetingsRepository Implements ITaskUnitOfWork.MeetingLinks, IFlatTaskUnitOfWork.Meetings
      Get
        Return _meetingsLinks
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Notes As INotesRepository Implements ITaskUnitOfWork.Notes, IFlatTaskUnitOfWork.NotesRepository
      Get
        Return _notes
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property ProjectRights As IProjectRightsRepository Implements ITaskUnitOfWork.ProjectRights
      Get
        Return _projectRights
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TaskFolders As ITaskFoldersRepository Implements ITaskUnitOfWork.TaskFolders
      Get
        Return _projects
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property ReadMarks As Models.Common.IReadMarksRepository Implements ITaskUnitOfWork.ReadMarks
      Get
        Return _readMarks
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Reminders As Models.Common.IRemindersRepository Implements ITaskUnitOfWork.Reminders
      Get
        Return _reminders
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Sprints As ISprintsRepository Implements ITaskUnitOfWork.Sprints
      Get
        Return _sprints
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Tags As ITagsRepository Implements ITaskUnitOfWork.Tags
      Get
        Return _tags
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Tasks As ITasksRepository Implements ITaskUnitOfWork.Tasks, IFlatTaskUnitOfWork.TaskRepository
      Get
        Return _tasks
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TaskTemplateActions As IGenericRepository(Of TaskTemplateAction) Implements ITaskUnitOfWork.TaskTemplateActions
      Get
        Return _taskTemplateActions
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TaskTemplates As IGenericRepository(Of TaskTemplate) Implements ITaskUnitOfWork.TaskTemplates
      Get
        Return _taskTemplates
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TaskTemplateVisibilities As IGenericRepository(Of Visibility) Implements ITaskUnitOfWork.TaskTemplateVisibilities
      Get
        Return _templateVisibilities
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property VersionInfo As IVersionInfoRepository Implements ITaskUnitOfWork.VersionInfo, IFlatTaskUnitOfWork.VersionInfo
      Get
        Return _versionInfo
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Views As Models.Common.IViewsRepository Implements ITaskUnitOfWork.Views
      Get
        Return _views
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property DocumentsEmployments As Models.EmployeePortal.IEmploymentsRepository Implements ITaskUnitOfWork.DocumentsEmployments
      Get
        Return _employments
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property States As IStatesRepository Implements ITaskUnitOfWork.States, IFlatTaskUnitOfWork.States
      Get
        Return _state
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Types As ITypesRepository Implements ITaskUnitOfWork.Types, Models.TreeLists.ITreeListUnitOfWork.Types
      Get
        ' Also backs ITreeListUnitOfWork.Types. Together with Lists, Items and the private
        ' Employments, this lets the class serve as ITreeListUnitOfWork.
        Return _types
      End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property TaskContext As ITaskContextsRepository Implements ITaskUnitOfWork.TaskContext
      Get
        Return _taskContext
      End Get
    End Property

    ''' <summary> Gets the unit of work for simple lists. </summary>
    Public ReadOnly Property SimpleList As Models.SimpleList.ISimpleListUnitOfWork Implements ITaskUnitOfWork.SimpleList
      Get
        Return _simpleList
      End Get
    End Property

    Public ReadOnly Property DocumentsRepository As Models.Documents.IDocumentsUnitOfWork Implements ITaskUnitOfWork.DocumentsRepository
      Get
        Return _documents
      End Get
    End Property

    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements ITaskUnitOfWork.Businesses
      Get
        Return _businesses
      End Get
    End Property

    Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements ITaskUnitOfWork.Departments
      Get
        Return _departments
      End Get
    End Property

    Public ReadOnly Property Teams As IGenericRepository(Of Models.Organization.Team) Implements ITaskUnitOfWork.Teams
      Get
        Return _teams
      End Get
    End Property

    Public ReadOnly Property Lists As Models.TreeLists.ITreeListRepository Implements Models.TreeLists.ITreeListUnitOfWork.Lists
      Get
        Return _treeLists
      End Get
    End Property

    Public ReadOnly Property Items As Models.TreeLists.ITreeListItemRepository Implements Models.TreeLists.ITreeListUnitOfWork.Items
      Get
        Return _treeItems
      End Get
    End Property

    ''' <summary>
    ''' Private, yet reachable through ITreeListUnitOfWork.Employments, because Visual Basic lets a
    ''' private member implement an interface member. Code holding the class type cannot call it
    ''' directly.
    ''' </summary>
    Private ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository Implements Models.TreeLists.ITreeListUnitOfWork.Employments
      Get
        Return _treeEmployments
      End Get
    End Property

    Public ReadOnly Property Remindings As Models.Remindings.IRemindingsRepository Implements ITaskUnitOfWork.Remindings
      Get
        Return _remindings
      End Get
    End Property

    ''' <summary> Creates a new instance of this class. </summary>
    ''' <param name="contextFactory"> Context for the unit of work. </param>
    Public Sub New(contextFactory As Func(Of HumanResourcesEntities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      ' Must be assigned before the repositories are built, because the TaskContextsRepository
      ' below receives this field rather than the parameter. If this line were moved later, that
      ' repository would receive Nothing.
      _contextFactory = contextFactory
      _actions = New TaskActionsRepository(contextFactory)
      _attachments = New Documents.AttachmentsRepository(contextFactory)
      _categories = New Common.CategoriesRepository(contextFactory)
      _customerProjects = New Feeds.CustomerProjectsRepository(contextFactory)
      _customers = New CustomerManagement.CustomerListDataAccess(contextFactory)
      _employments = New EmployeePortal.EmploymentsRepository(contextFactory)
      _groups = New Common.GroupsRepository(contextFactory)
      _historyEntries = New HistoryEntriesRepository(contextFactory)
      _meetingsLinks = New MeetingLinksRepository(contextFactory)
      _notes = New Common.NotesRepository(contextFactory)
      _projectRights = New ProjectRightsRepository(contextFactory)
      _projects = New FoldersRepository(contextFactory)
      _readMarks = New Common.ReadMarksRepository(contextFactory)
      _reminders = New Common.RemindersRepository(contextFactory)
      _sprints = New SprintsRepository(contextFactory)
      _tags = New TagsRepository(contextFactory)
      ' Receives the field set above, which holds the same delegate as the parameter.
      _taskContext = New TaskContextsRepository(_contextFactory)
      _tasks = New TasksRepository(contextFactory)
      _taskTemplateActions = New TaskTemplateActionsRepository(contextFactory)
      _taskTemplates = New TaskTemplatesRepository(contextFactory)
      _templateVisibilities = New TaskTemplateVisibilitiesRepository(contextFactory)
      _types = New Common.TypesRepository(contextFactory)
      _versionInfo = New VersionInfoRepository(contextFactory)
      _views = New Common.ViewsRepository(contextFactory)
      _state = New Common.StatesRepository(contextFactory)
      ' The nested units get the same factory and build their own repositories from it.
      _simpleList = New SimpleList.SimpleListUnitOfWork(contextFactory)
      _documents = New Documents.DocumentsUnitOfWork(contextFactory)
      _businesses = New Assignments.BusinessesRepository(contextFactory)
      _departments = New Assignments.DepartmentsRepository(contextFactory)
      _teams = New Organization.TeamsRepository(contextFactory)
      _treeEmployments = New Feeds.EmploymentsRepository(contextFactory)
      _treeItems = New TreeLists.TreeListItemRepository(contextFactory)
      _treeLists = New TreeLists.TreeListRepository(contextFactory)
      _remindings = New Remindings.RemindingsRepository(contextFactory)
    End Sub

    ''' <inheritdoc />
    Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
      ' Clears the same 20 members, in the same order, that SaveChanges(context) stages, including
      ' the nested simple-list and documents units. EventsUnitOfWork reaches this method through
      ' its own ClearChanges.
      _actions.ClearChanges()
      _attachments.ClearChanges()
      _historyEntries.ClearChanges()
      _meetingsLinks.ClearChanges()
      _notes.ClearChanges()
      _projects.ClearChanges()
      _readMarks.ClearChanges()
      _reminders.ClearChanges()
      _taskContext.ClearChanges()
      _tasks.ClearChanges()
      _taskTemplateActions.ClearChanges()
      _taskTemplates.ClearChanges()
      _templateVisibilities.ClearChanges()
      _versionInfo.ClearChanges()
      _views.ClearChanges()
      _simpleList.ClearChanges()
      _documents.ClearChanges()
      _treeLists.ClearChanges()
      _treeItems.ClearChanges()
      _remindings.ClearChanges()
    End Sub

    ''' <inheritdoc />
    Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
      ' Stand-alone commit path. The context is created for this save only and disposed when the
      ' Using block ends, even if a step throws.
      Using databaseContext As HumanResourcesEntities = _contextFactory.Invoke
        ' Keeps one open connection for all the staging calls and the commit that follows.
        databaseContext.Database.Connection.Open()
        ' Delegates staging to the overload below, so this path and a caller such as
        ' EventsUnitOfWork write the same members in the same order.
        SaveChanges(databaseContext)
        ' A single commit for everything the staging calls left tracked in the context.
        databaseContext.SaveChanges()
        ' Runs only after the commit succeeds. On an exception it is skipped, and the members keep
        ' their pending state.
        ClearChanges()
      End Using
    End Sub

    ''' <summary> Saves all changes to database via the given context. </summary>
    ''' <param name="context"> A context for the unit of work. </param>
    Public Sub SaveChanges(context As HumanResourcesEntities)
      ' Only hands pending changes to the given context; it neither commits that context nor
      ' clears any state. The caller must call the context's SaveChanges and then ClearChanges, in
      ' that order, as both parameterless SaveChanges methods do.
      _actions.SaveChanges(context)
      _attachments.SaveChanges(context)
      _historyEntries.SaveChanges(context)
      _meetingsLinks.SaveChanges(context)
      _notes.SaveChanges(context)
      _projects.SaveChanges(context)
      _readMarks.SaveChanges(context)
      _reminders.SaveChanges(context)
      _taskContext.SaveChanges(context)
      _tasks.SaveChanges(context)
      _taskTemplateActions.SaveChanges(context)
      _taskTemplates.SaveChanges(context)
      _templateVisibilities.SaveChanges(context)
      _versionInfo.SaveChanges(context)
      _views.SaveChanges(context)
      ' Nested units receive the same context, so their changes are committed in the caller's one
      ' commit rather than in one of their own.
      _simpleList.SaveChanges(context)
      _documents.SaveChanges(context)
      _treeLists.SaveChanges(context)
      _treeItems.SaveChanges(context)
      _remindings.SaveChanges(context)
    End Sub

  End Class

End Namespace
