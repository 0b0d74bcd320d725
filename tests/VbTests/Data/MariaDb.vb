Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports ViewModels.Services

Namespace DataTests
    ''' <summary>
    ''' 012's and 013's parts joined as the program joins them, on the suite's MariaDB: every
    ''' repository gets the Func(Of Entities) that the Kernel hands on, and a data component's
    ''' changes are saved as its data component system saves them.
    ''' </summary>
    Friend Module MariaDb
        ''' <summary>
        ''' Built once and shared by every test. Its ContextFactory, a Func(Of Entities) that opens
        ''' a new Entities on the test connection string, is what the repositories and the helpers
        ''' below receive. CreateContext hands Save a wrapper whose EntitiesContext it stages on.
        ''' </summary>
        Friend ReadOnly Contexts As New DataComponentContextFactory(Function() New Entities(DataModelsHumanResources.EntitiesTests.ConnectionString()), Nothing)

        ''' <summary>Stages a repository's changes in one context and saves it.</summary>
        Friend Sub Save(stage As Action(Of Entities))
            ' One context holds all of stage's changes, so SaveChanges writes them together. If
            ' stage throws, nothing is saved, and Using still disposes the context.
            Using context = Contexts.CreateContext()
                stage(context.EntitiesContext)
                context.EntitiesContext.SaveChanges()
            End Using
        End Sub

        ''' <summary>Stores rows that the repository under test only reads.</summary>
        Friend Sub Store(ParamArray rows As Object())
            ' Each call uses its own context, so stored rows are tracked by no repository's
            ' context and must be read back from the database.
            Using context = Contexts.ContextFactory.Invoke()
                For Each row In rows
                    ' The set is chosen by each row's runtime type, so one call can mix entity
                    ' types; all the rows go in the single SaveChanges below.
                    context.Set(row.GetType()).Add(row)
                Next
                context.SaveChanges()
            End Using
        End Sub

        ''' <summary>Waits up to five seconds for what a view model loads after its call returns.</summary>
        Friend Async Function WaitFor(condition As Func(Of Boolean)) As Task
            ' 100 tries with 50 ms delays make the five seconds. The condition is checked before
            ' each delay, so a condition that is already true returns at once. After the last try
            ' the function returns without failing, so the caller must still assert the condition
            ' itself.
            For wait = 1 To 100
                If condition() Then Return
                Await Task.Delay(50)
            Next
        End Function

        ''' <summary>Removes a test's rows where its repository deletes none.</summary>
        Friend Sub RemoveRows(Of T As Class)(rows As Func(Of Entities, DbSet(Of T)), match As Expression(Of Func(Of T, Boolean)))
            Using context = Contexts.ContextFactory.Invoke()
                ' rows is invoked twice on the same context and gives the same set. RemoveRange
                ' takes the rows that match selects, and SaveChanges deletes them.
                rows(context).RemoveRange(rows(context).Where(match))
                context.SaveChanges()
            End Using
        End Sub

        ''' <summary>The program's exception handler: a view model's failure fails the test.</summary>
        Friend Class Rethrowing
            Implements IExceptionHandler

            ''' <summary>
            ''' The title and calling method go into the message and the original exception is kept
            ''' as the inner one, so the failing test shows both.
            ''' </summary>
            Public Sub HandleException(title As String, ex As Exception, Optional callMethod As String = Nothing) Implements IExceptionHandler.HandleException
                Throw New InvalidOperationException($"{title} ({callMethod})", ex)
            End Sub

            Public Sub HandleException(ex As String) Implements IExceptionHandler.HandleException
                Throw New InvalidOperationException(ex)
            End Sub
        End Class

        ''' <summary>
        ''' The program's services as a view model asks for them: the signed-in employment and
        ''' the exception handler; nothing else is asked for.
        ''' </summary>
        Friend Class SignedIn
            Implements IServicesFactory, IEnvironmentInfoProvider
            ''' <summary>
            ''' A new id per instance, returned by GetUserEmploymentId as the signed-in employment.
            ''' </summary>
            Public ReadOnly Employment As Guid = Guid.NewGuid()
            Public Function GetEnvironmentProvider() As IEnvironmentInfoProvider Implements IServicesFactory.GetEnvironmentProvider
                ' Returning itself makes one object answer both the factory's and the
                ' environment's calls, so both see the same Employment.
                Return Me
            End Function
            Public Function GetUserEmploymentId() As Guid? Implements IEnvironmentInfoProvider.GetUserEmploymentId
                Return Employment
            End Function
            Public Function GetExceptionHandler() As IExceptionHandler Implements IServicesFactory.GetExceptionHandler
                ' Each call gets a new Rethrowing, so any exception a view model reports is
                ' rethrown into the test.
                Return New Rethrowing()
            End Function
            Public Function GetSelectedDate() As Date Implements IEnvironmentInfoProvider.GetSelectedDate
                Return Date.Today
            End Function
#Region "Not asked for"
            ''' <summary>
            ''' From here on every member returns its type's default; a view model that calls one
            ''' gets no service back.
            ''' </summary>
            Public Function GetEnumNamesService() As IEnumNamesService Implements IServicesFactory.GetEnumNamesService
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
            Public Function GetUserEmploymentRightsResolver() As IGetUserEmploymentRightsResolver Implements IEnvironmentInfoProvider.GetUserEmploymentRightsResolver
                Return Nothing
            End Function
            Public Function GetAllowPreviewFunctions() As Boolean Implements IEnvironmentInfoProvider.GetAllowPreviewFunctions
                Return False
            End Function
#End Region
        End Class
    End Module
End Namespace
