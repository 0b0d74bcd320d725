' Unit of work for flat task access. It extends IRepository and the tree list unit of work with
' repositories for tasks, states, notes, businesses, departments, history, meetings, categories,
' versions, remindings and actions. For simple lists and documents it nests whole units of work
' instead of single repositories. ITaskUnitOfWork builds on this interface and redeclares several
' of these member names.
Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface zur Bereitstellung einer Unit of Work für alle Tasks (=Jobs, Actions, Milestones, Reports)
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IFlatTaskUnitOfWork
        Inherits IRepository
        Inherits TreeLists.ITreeListUnitOfWork

        ''' <summary>
        ''' Zugriff auf Tasks
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property TaskRepository As ITasksRepository

        ReadOnly Property States As Common.IStatesRepository
        ReadOnly Property SimpleList As SimpleList.ISimpleListUnitOfWork
        ReadOnly Property NotesRepository As Notes.INotesRepository
        ReadOnly Property DocumentsRepository As Documents.IDocumentsUnitOfWork
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property Departments As Assignment.IDepartmentsRepository
        ReadOnly Property History As ITaskHistoryEntriesRepository
        ReadOnly Property Meetings As ITaskMeetingsRepository
        ReadOnly Property Categories As Common.ICategoriesRepository
        ReadOnly Property VersionInfo As IVersionInfoRepository
        ReadOnly Property Remindings As Remindings.IRemindingsRepository
        ''' <summary>
        ''' Actions here and Actions in ITaskUnitOfWork both return ITaskActionsRepository.
        ''' </summary>
        ReadOnly Property Actions As ITaskActionsRepository

    End Interface

End Namespace
