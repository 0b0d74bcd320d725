' Bundles the repositories a support view needs behind one unit of work. All of them are built
' from the same context factory. Only notes, support entries and customer contact ways keep
' pending changes here. SaveChanges passes one shared context to those three, so their inserts,
' updates and deletes are committed in a single context save, and then it clears their pending
' state. The other repositories are exposed only through the read-only properties.
Imports Lorvator.DataModels.HumanResources
Imports Models.Support

Namespace Support
    Public Class SupportEntryUnitOfWork
        Implements ISupportUnitOfWork

#Region "Fields"

        Private _supportEntrys As SupportEntrysRepository
        Private _supportEntryCustomerInfo As SupportCustomerInfoRepository
        Private _customers As CustomerManagement.CustomerListDataAccess
        Private _notes As Common.NotesRepository
        Private _states As Common.StatesRepository
        Private _employments As Employees.EmploymentsRepository
        Private _tasks As TaskManagement.TasksRepository
        Private _customerContactWays As CustomerManagement.CustomerContactWaysRepository
        ''' <summary>
        ''' Kept so SaveChanges can create the one context that the three change-tracking
        ''' repositories write into.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Properties"

        Public ReadOnly Property SupportEntrys As Models.Support.ISupportEntrysRepository Implements ISupportUnitOfWork.SupportEntrys
            Get
                Return _supportEntrys
            End Get
        End Property

        Public ReadOnly Property SupportEntryCustomerInfo As Models.Support.ISupportCustomerInfoRepository Implements ISupportUnitOfWork.SupportEntryCustomerInfo
            Get
                Return _supportEntryCustomerInfo
            End Get
        End Property

        ' Other ---------------------------
        Public ReadOnly Property Customers As Models.CustomerManagement.ICustomerListRepository Implements ISupportUnitOfWork.Customers
            Get
                Return _customers
            End Get
        End Property

        Public ReadOnly Property Notes As Models.Notes.INotesRepository Implements ISupportUnitOfWork.Notes
            Get
                Return _notes
            End Get
        End Property

        Public ReadOnly Property States As Models.Common.IStatesRepository Implements ISupportUnitOfWork.States
            Get
                Return _states
            End Get
        End Property

        Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ISupportUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property

        Public ReadOnly Property Tasks As Models.TaskManagement.ITasksRepository Implements ISupportUnitOfWork.Tasks
            Get
                Return _tasks
            End Get
        End Property

        Public ReadOnly Property ContactWays As Models.CustomerManagement.IContactWaysRepository Implements ISupportUnitOfWork.ContactWays
            Get
                Return _customerContactWays
            End Get
        End Property

#End Region 'Properties

#Region "Constructor"

        ''' <summary>
        ''' Builds every repository from the same factory. The support entries repository gets no
        ''' icon dictionary, so entries loaded through it never get a MarkIcon.
        ''' </summary>
        Public Sub New(ContextFactory As Func(Of Entities), EnumNamesService As ViewModels.Services.IEnumNamesService)
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

            _contextFactory = ContextFactory
            _customers = New CustomerManagement.CustomerListDataAccess(ContextFactory)
            _employments = New Employees.EmploymentsRepository(ContextFactory)
            _notes = New Common.NotesRepository(ContextFactory)
            _supportEntrys = New SupportEntrysRepository(ContextFactory, EnumNamesService, Nothing)
            _supportEntryCustomerInfo = New SupportCustomerInfoRepository(ContextFactory, EnumNamesService)
            _states = New Common.StatesRepository(ContextFactory)
            _tasks = New TaskManagement.TasksRepository(ContextFactory)
            _customerContactWays = New CustomerManagement.CustomerContactWaysRepository(ContextFactory)
        End Sub

        ''' <summary>
        ''' Same wiring as the first constructor, except that MarkIcons is handed to the support
        ''' entries repository. That repository then fills MarkIcon from it when it loads entries.
        ''' </summary>
        Public Sub New(ContextFactory As Func(Of Entities), EnumNamesService As ViewModels.Services.IEnumNamesService, MarkIcons As Dictionary(Of HumanResourcesEnums.TaskMarkierungen, Byte()))
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

            _contextFactory = ContextFactory
            _customers = New CustomerManagement.CustomerListDataAccess(ContextFactory)
            _employments = New Employees.EmploymentsRepository(ContextFactory)
            _notes = New Common.NotesRepository(ContextFactory)
            _supportEntrys = New SupportEntrysRepository(ContextFactory, EnumNamesService, MarkIcons)
            _supportEntryCustomerInfo = New SupportCustomerInfoRepository(ContextFactory, EnumNamesService)
            _states = New Common.StatesRepository(ContextFactory)
            _tasks = New TaskManagement.TasksRepository(ContextFactory)
            _customerContactWays = New CustomerManagement.CustomerContactWaysRepository(ContextFactory)
        End Sub

#End Region ' Constructor

#Region "Methods"

        ''' <summary>
        ''' Cancels all pending data changes.
        ''' </summary>
        Public Sub ClearChanges() Implements ISupportUnitOfWork.ClearChanges
            ' Only these three repositories hold pending changes. The others are not cleared
            ' because this class never saves through them.
            _notes.ClearChanges()
            _supportEntrys.ClearChanges()
            _customerContactWays.ClearChanges()
        End Sub

        ''' <summary>
        ''' Saves all pending changes.
        ''' </summary>
        Public Sub SaveChanges() Implements ISupportUnitOfWork.SaveChanges
            ' Each repository only queues its additions, edits and removals on the shared context.
            ' Nothing reaches the database until context.SaveChanges commits them together. If a
            ' repository were saved with its own parameterless SaveChanges instead, it would
            ' commit separately.
            Using context = _contextFactory.Invoke
                _notes.SaveChanges(context)
                _supportEntrys.SaveChanges(context)
                _customerContactWays.SaveChanges(context)
                context.SaveChanges()

                ' Runs only after the commit succeeds. If context.SaveChanges throws, this line is
                ' skipped, so the pending sets are kept and the save can be retried.
                ClearChanges() 'clear all change
            End Using
        End Sub

#End Region '  Methods

    End Class
End Namespace
