Imports Models.TaskManagement
Imports ViewModels.Services
Imports ViewModels.TaskManagement.Folders
Imports Xunit

Public Class TaskFoldersListTests

    ''' <summary>
    ''' The signed-in employment and its folders, as the program's services and repository give
    ''' them; nothing else is asked for.
    ''' </summary>
    Private Class Environment
        Implements IServicesFactory, IEnvironmentInfoProvider, ITaskFoldersRepository
        ''' <summary>
        ''' Each instance gets a new employment id. The same value is returned as the user's
        ''' employment and matched by the folder query.
        ''' </summary>
        Public Employment As Guid = Guid.NewGuid()
        ''' <summary>
        ''' Tests fill this list, and the repository hands out this very list, so the list view
        ''' model works on the test's own folder objects.
        ''' </summary>
        Public Folders As New List(Of TaskFolder)
        ''' <summary>
        ''' Returns itself, so one object serves as services factory, environment provider and
        ''' folder repository.
        ''' </summary>
        Public Function GetEnvironmentProvider() As IEnvironmentInfoProvider Implements IServicesFactory.GetEnvironmentProvider
            Return Me
        End Function
        Public Function GetUserEmploymentId() As Guid? Implements IEnvironmentInfoProvider.GetUserEmploymentId
            Return Employment
        End Function
        ''' <summary>
        ''' Only the matching employment id gets the folders, and any other id gets a new empty
        ''' list. A loaded list therefore shows the view model asked with the employment from the
        ''' environment.
        ''' </summary>
        Public Function GetEmploymentFolders(employmentId As Guid) As IEnumerable(Of TaskFolder) Implements ITaskFoldersRepository.GetEmploymentFolders
            Return If(employmentId = Employment, Folders, New List(Of TaskFolder))
        End Function
#Region "Not asked for"
        ''' <summary>
        ''' From here on the getters return Nothing, an empty id or False, with one exception noted
        ''' below.
        ''' </summary>
        Public Function GetEnumNamesService() As IEnumNamesService Implements IServicesFactory.GetEnumNamesService
            Return Nothing
        End Function
        Public Function GetExceptionHandler() As IExceptionHandler Implements IServicesFactory.GetExceptionHandler
            Return Nothing
        End Function
        Public Function GetFilterResolver() As IFilterResolver Implements IServicesFactory.GetFilterResolver
            Return Nothing
        End Function
        Public Function GetLocalizationService() As IViewModelStringsService Implements IServicesFactory.GetLocalizationService
            Return Nothing
        End Function
        Public Function GetLoadingNotificationService() As ILoadingNotificationService Implements IServicesFactory.GetLoadingNotificationService
            Return Nothing
        End Function
        Public Function GetGroupingServiceFactory() As ViewModels.Grouping.IGroupServiceFactory Implements IServicesFactory.GetGroupingServiceFactory
            Return Nothing
        End Function
        Public Function GetLazyLoadingService() As ILazyLoadingService Implements IServicesFactory.GetLazyLoadingService
            Return Nothing
        End Function
        Public Function GetLoggingService() As Logging.ILoggingService Implements IServicesFactory.GetLoggingService
            Return Nothing
        End Function
        Public Function GetDispatcher() As IDispatcher Implements IServicesFactory.GetDispatcher
            Return Nothing
        End Function
        Public Function GetProgramId() As HumanResourcesEnums.ProgrammIds Implements IEnvironmentInfoProvider.GetProgramId
            Return Nothing
        End Function
        Public Function GetUserEmploymentData() As Models.Employees.Employment Implements IEnvironmentInfoProvider.GetUserEmploymentData
            Return Nothing
        End Function
        Public Function GetUserId() As Guid Implements IEnvironmentInfoProvider.GetUserId
            Return Guid.Empty
        End Function
        Public Function GetUserName() As String Implements IEnvironmentInfoProvider.GetUserName
            Return Nothing
        End Function
        Public Function GetVisibilityLevel() As HumanResourcesEnums.Sichtbarkeitslevel Implements IEnvironmentInfoProvider.GetVisibilityLevel
            Return Nothing
        End Function
        ''' <summary>
        ''' Unlike the other getters in this region, this one returns today rather than a default
        ''' value.
        ''' </summary>
        Public Function GetSelectedDate() As Date Implements IEnvironmentInfoProvider.GetSelectedDate
            Return Date.Today
        End Function
        Public Function GetUserEmploymentRightsResolver() As IGetUserEmploymentRightsResolver Implements IEnvironmentInfoProvider.GetUserEmploymentRightsResolver
            Return Nothing
        End Function
        Public Function GetAllowPreviewFunctions() As Boolean Implements IEnvironmentInfoProvider.GetAllowPreviewFunctions
            Return False
        End Function
        ''' <summary>
        ''' The change methods record nothing.
        ''' </summary>
        Public Sub Add(project As TaskFolder) Implements ITaskFoldersRepository.Add
        End Sub
        Public Sub Delete(project As TaskFolder) Implements ITaskFoldersRepository.Delete
        End Sub
        Public Sub MarkAsChanged(project As TaskFolder) Implements ITaskFoldersRepository.MarkAsChanged
        End Sub
        Public Sub ClearChanges() Implements ITaskFoldersRepository.ClearChanges
        End Sub
        ''' <summary>
        ''' The item lookups return Nothing, so no folder can be reached through them.
        ''' </summary>
        Public Function GetItem(id As Guid) As TaskFolder Implements ITaskFoldersRepository.GetItem
            Return Nothing
        End Function
        Public Function GetItems(ids As IEnumerable(Of Guid)) As IList(Of TaskFolder) Implements ITaskFoldersRepository.GetItems
            Return Nothing
        End Function
        Public Function GetItems(query As Models.Repositories.IQuery(Of TaskFolder)) As IEnumerable(Of TaskFolder) Implements ITaskFoldersRepository.GetItems
            Return Nothing
        End Function
#End Region
    End Class

    <Fact>
    Public Sub LoadFolders_PutsTheFolderWithoutProjectFirstAndSortsTheOthers()
        Dim environment As New Environment()
        ' The sort keys are: b has SortId 2; a and a2 share SortId 1 and differ in IdPrefix, Z
        ' against A; none has an empty ProjectUID and SortId 9.
        Dim b = New TaskFolder With {.ProjectUID = Guid.NewGuid(), .SortId = 2, .Name = "B"}
        Dim a = New TaskFolder With {.ProjectUID = Guid.NewGuid(), .SortId = 1, .IdPrefix = "Z", .Name = "A"}
        Dim a2 = New TaskFolder With {.ProjectUID = Guid.NewGuid(), .SortId = 1, .IdPrefix = "A", .Id = 7, .Name = "A2"}
        Dim none = New TaskFolder With {.ProjectUID = Guid.Empty, .SortId = 9, .Name = "Ohne"}
        ' The folders are added out of order, so the expected order can only come from sorting.
        environment.Folders.AddRange({b, a, none, a2})
        ' The one fake object is passed both as services and as repository.
        Dim list As New FoldersListViewModel(environment, environment)
        ' Wait blocks until the asynchronous load finishes, because this test is a plain Sub.
        list.LoadFoldersAsync().Wait()
        ' none comes first despite its SortId of 9 because it has no project. a2 precedes a within
        ' SortId 1 because IdPrefix A sorts before Z, and b with SortId 2 comes last.
        Assert.Equal({"Ohne", "A2", "A", "B"}, list.Folders.Select(Function(f) f.Name).ToArray())
        ' The folder without a project is expected to get a non-empty ProjectUID during loading,
        ' which changes the object the repository returned.
        Assert.NotEqual(Guid.Empty, none.ProjectUID)
        ' IsBusy must be back to False once the load has finished.
        Assert.False(list.IsBusy)
    End Sub

End Class
