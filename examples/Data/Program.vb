Imports Lorvator.DataModels.HumanResources
Imports Repositories
Imports ViewModels.Services

''' <summary>
''' Plays the program that 012's repositories and 013's view models were made for, on the suite's
''' MariaDB: Entities comes from the connection string Entities in App.config, 012's Kernel hands
''' out a component system over a DataComponentContextFactory, every repository gets that
''' factory's Func(Of Entities), as the Kernel hands it on, and
''' one view model runs over a repository. It loads and saves through one repository of each area,
''' prints what it did and removes what it wrote.
''' </summary>
Module Program

    Private ReadOnly Contexts As New DataComponentContextFactory(Function() New Entities(), Nothing)
    Private ReadOnly Kernel As New DCS.Kernel(Contexts)

    Function Main() As Integer
        Try
            Customers()
            States()
            Documents()
            Tasks()
            Events()
            Settlements()
            Rooms()
            Employees()
            Cashbook()
            Worktimes()
            PlansAndFeeds()
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            Return 1
        End Try
    End Function

    ''' <summary>The base articles view model over its repository: load, create, rename, save.</summary>
    Private Sub Customers()
        Dim handler As New ConsoleExceptionHandler()
        Dim viewModel As New ViewModels.CustomerManagement.EditBaseArticlesViewModel(New CustomerManagement.BaseArticlesRepository(Contexts.ContextFactory), handler)
        viewModel.LoadBaseArticlesAsync().Wait()
        Dim before = viewModel.Articles.Count
        viewModel.CreateNewArticle()
        viewModel.ArticleName = "Beispielartikel"
        viewModel.SaveChangesAsync().Wait()
        If handler.Failed Then Throw New InvalidOperationException("The base articles were not saved.")
        Dim id = viewModel.SelectedArticle.ArticleUID
        Dim saved = New CustomerManagement.BaseArticlesRepository(Contexts.ContextFactory).GetArticle(id)
        Console.WriteLine($"Customers: the base articles view model loaded {before} articles and saved '{saved.Name}' (number {saved.ArticleId}).")
        ' The repository deletes no articles; the example removes its own row.
        RemoveRow(Function(c) c.BasisartikelSet, Function(x) x.BasisArtikelUID = id)
    End Sub

    ''' <summary>The chapters' component system from the Kernel: its states repository stages, the system saves.</summary>
    Private Sub States()
        Dim system = Kernel.Get(Of Models.Roadmaps.Chapters.IChaptersDataComponentSystem)()
        Dim state As New Models.Common.State With {.StateUID = Guid.NewGuid(), .Name = "Beispiel", .ShortName = "BSP", .Type = HumanResourcesEnums.StatuswerteTypen.Task}
        system.States.Add(state)
        system.SaveChanges()
        Dim loaded = New Common.StatesRepository(Contexts.ContextFactory).GetState(state.StateUID)
        Console.WriteLine($"States: saved and loaded the task state '{loaded.Name}' ({loaded.ShortName}).")
        RemoveRow(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = state.StateUID)
    End Sub

    Private Sub Documents()
        Dim repository As New Documents.BaseFoldersRepository(Contexts.ContextFactory)
        Dim folder As New Models.Documents.BaseFolder With {.BaseFolderUID = Guid.NewGuid(), .Name = "Beispielordner", .Number = 901, .DefaultPath = "/tmp/beispiel",
            .AssignedFunctions = New List(Of HumanResourcesEnums.BasisordnerFunktionen) From {HumanResourcesEnums.BasisordnerFunktionen.Vorlagen}}
        repository.Add(folder)
        repository.SaveChanges()
        Dim again As New Documents.BaseFoldersRepository(Contexts.ContextFactory)
        Dim loaded = again.GetFolders().Single(Function(x) x.BaseFolderUID = folder.BaseFolderUID)
        Console.WriteLine($"Documents: saved and loaded the base folder '{loaded.Name}' with {loaded.AssignedFunctions.Count} default assignment(s).")
        again.Delete(loaded)
        again.SaveChanges()
    End Sub

    Private Sub Tasks()
        Dim repository As New TaskManagement.VersionInfoRepository(Contexts.ContextFactory)
        Dim taskId = Guid.NewGuid()
        repository.Add(New Models.TaskManagement.VersionInfo With {.VersionInfoUID = Guid.NewGuid(), .TaskUID = taskId, .AvailableSinceVersion = "2.4", .CustomerInformation = "Neu im Export"})
        repository.SaveChanges()
        Dim again As New TaskManagement.VersionInfoRepository(Contexts.ContextFactory)
        Dim loaded = again.GetTaskInfo(taskId).Single()
        Console.WriteLine($"Tasks: saved and loaded the version info '{loaded.CustomerInformation}' since version {loaded.AvailableSinceVersion}.")
        again.Delete(loaded)
        again.SaveChanges()
    End Sub

    ''' <summary>The agenda repository stages into a context that the caller saves.</summary>
    Private Sub Events()
        Dim repository As New Repositories.Events.AgendaRepository(Contexts.ContextFactory)
        Dim eventId = Guid.NewGuid()
        Dim top As New Models.Events.AgendaTop With {.AgendaTopUID = Guid.NewGuid(), .EventUID = eventId, .Id = 1, .Name = "Begrüßung", .CreatedAt = Date.Now, .CreatorUID = Guid.NewGuid()}
        repository.Add(top)
        Save(AddressOf repository.SaveChanges)
        Dim again As New Repositories.Events.AgendaRepository(Contexts.ContextFactory)
        Dim loaded = again.GetEventTops(eventId).Single()
        Console.WriteLine($"Events: saved and loaded the agenda item {loaded.Id} '{loaded.Name}'.")
        again.Delete(loaded)
        Save(AddressOf again.SaveChanges)
    End Sub

    Private Sub Settlements()
        Dim repository As New Settlements.SettlementModelsRepository(Contexts.ContextFactory)
        Dim model As New Models.Settlements.SettlementModel With {.SettlementModelUID = Guid.NewGuid(), .NameLong = "Beispielmodell", .NameShort = "BM"}
        repository.Add(model)
        Save(AddressOf repository.SaveChanges)
        Dim again As New Settlements.SettlementModelsRepository(Contexts.ContextFactory)
        Dim loaded = again.GetAll().Single(Function(x) x.SettlementModelUID = model.SettlementModelUID)
        Console.WriteLine($"Settlements: saved and loaded the settlement model '{loaded.NameLong}'.")
        ' The repository cancels a model (Storno); the example removes its own row.
        RemoveRow(Function(c) c.FST_AbrechnungsmodelleSet, Function(x) x.AbrechnungsmodellUID = model.SettlementModelUID)
    End Sub

    ''' <summary>Rooms are a data component: they are staged into a context that the caller saves.</summary>
    Private Sub Rooms()
        Dim repository As New Repositories.Rooms.RoomsRepository(Contexts.ContextFactory)
        Dim room As New Models.Rooms.Room With {.Id = Guid.NewGuid(), .BusinessId = Guid.NewGuid(), .Name = "Beispielraum", .Shortname = "BR"}
        repository.Add(room)
        Save(AddressOf repository.SaveChanges)
        Dim again As New Repositories.Rooms.RoomsRepository(Contexts.ContextFactory)
        Dim loaded = again.GetBusinessRooms(room.BusinessId).Single()
        Console.WriteLine($"Rooms: saved and loaded the room '{loaded.Name}'.")
        again.Delete(loaded)
        Save(AddressOf again.SaveChanges)
    End Sub

    ''' <summary>An absence needs its reason, which the example writes through Entities.</summary>
    Private Sub Employees()
        Dim reason As New FST_Fehlgründe With {.FehlgrundUID = Guid.NewGuid(), .Bezeichnung = "Urlaub", .Kürzel = "U"}
        StoreRow(Function(c) c.FST_FehlgründeSet, reason)
        Dim repository As New EmployeePortal.AbsencesRepository(Contexts.ContextFactory)
        Dim absence As New Models.EmployeePortal.Absence With {.AbsenceUID = Guid.NewGuid(), .EmploymentUID = Guid.NewGuid(), .ReasonUID = reason.FehlgrundUID, .Day = Date.Today, .RequestDay = Date.Today}
        repository.Add(absence)
        repository.SaveChanges()
        Dim again As New EmployeePortal.AbsencesRepository(Contexts.ContextFactory)
        Dim loaded = again.GetItem(absence.AbsenceUID)
        Console.WriteLine($"Employees: saved and loaded an absence '{loaded.ReasonName}' on {loaded.Day:d}.")
        again.Delete(loaded)
        again.SaveChanges()
        RemoveRow(Function(c) c.FST_FehlgründeSet, Function(x) x.FehlgrundUID = reason.FehlgrundUID)
    End Sub

    ''' <summary>A booking template needs its account, which the example writes through Entities.</summary>
    Private Sub Cashbook()
        Dim account As New Konten With {.BuchungskontoUID = Guid.NewGuid(), .KontoNr = 4910, .Bezeichnung = "Porto"}
        StoreRow(Function(c) c.KontenSet, account)
        Dim repository As New Cashbook.BookingTemplatesRepository(Contexts.ContextFactory)
        Dim template As New Models.Cashbook.BookingTemplate With {.TemplateUID = Guid.NewGuid(), .SetUID = Guid.NewGuid(), .AccountUID = account.BuchungskontoUID, .BookingText = "Briefmarken", .Expenses = 8.5F}
        repository.Add(template)
        repository.SaveChanges()
        Dim again As New Cashbook.BookingTemplatesRepository(Contexts.ContextFactory)
        Dim loaded = again.GetTemplates(New Models.Repositories.Query(Of Models.Cashbook.BookingTemplate)(Function(t) t.SetUID = template.SetUID)).Single()
        Console.WriteLine($"Cashbook: saved and loaded the booking template '{loaded.BookingText}' on account {loaded.AccountNumber} {loaded.AccountName}.")
        again.Delete(loaded)
        again.SaveChanges()
        RemoveRow(Function(c) c.KontenSet, Function(x) x.BuchungskontoUID = account.BuchungskontoUID)
    End Sub

    ''' <summary>A worktime's performance needs its type, which the example writes through Entities.</summary>
    Private Sub Worktimes()
        Dim type As New Typen With {.TypUID = Guid.NewGuid(), .Bezeichnung = "Reinigung", .Kürzel = "RE"}
        StoreRow(Function(c) c.TypenSet, type)
        Dim repository As New Worktimes.PerformancesRepository(Contexts.ContextFactory)
        Dim performance As New Models.Worktimes.WorktimePerformance With {.Id = Guid.NewGuid(), .TimeId = Guid.NewGuid(), .TypeId = type.TypUID, .Amount = 2}
        repository.Add(performance)
        Save(AddressOf repository.SaveChanges)
        Dim again As New Worktimes.PerformancesRepository(Contexts.ContextFactory)
        Dim loaded = again.GetWorktimeEfforts(performance.TimeId).Single()
        Console.WriteLine($"Worktimes: saved and loaded {loaded.Amount} x '{loaded.TypeName}'.")
        again.Delete(loaded)
        Save(AddressOf again.SaveChanges)
        RemoveRow(Function(c) c.TypenSet, Function(x) x.TypUID = type.TypUID)
    End Sub

    ''' <summary>The shifts and the feeds' customers are only read.</summary>
    Private Sub PlansAndFeeds()
        Dim shifts = New Plans.ShiftsRepository(Contexts.ContextFactory).GetCurrentShifts({Guid.Empty}, {Guid.Empty})
        Dim customers = New Feeds.CustomersRepository(Contexts.ContextFactory).GetItems(New Models.Repositories.Query(Of Models.Feeds.Customer)(Function(c) True))
        Console.WriteLine($"Plans: loaded {shifts.Count} shift(s) for every business. Feeds: loaded {customers.Count()} customer(s).")
    End Sub

    ''' <summary>Writes a row that a repository only reads.</summary>
    Private Sub StoreRow(Of T As Class)(rows As Func(Of Entities, Data.Entity.DbSet(Of T)), row As T)
        Using context = Contexts.ContextFactory.Invoke()
            rows(context).Add(row)
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>Stages a repository's changes in one context and saves it, as the Kernel's data component systems do.</summary>
    Private Sub Save(stage As Action(Of Entities))
        Using context = Contexts.CreateContext()
            stage(context.EntitiesContext)
            context.EntitiesContext.SaveChanges()
        End Using
    End Sub

    ''' <summary>Removes a row that the example wrote where its repository deletes none.</summary>
    Private Sub RemoveRow(Of T As Class)(rows As Func(Of Entities, Data.Entity.DbSet(Of T)), match As Expressions.Expression(Of Func(Of T, Boolean)))
        Using context = Contexts.ContextFactory.Invoke()
            rows(context).RemoveRange(rows(context).Where(match))
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>The program's exception handler, which the view models report to.</summary>
    Private Class ConsoleExceptionHandler
        Implements IExceptionHandler

        Public Property Failed As Boolean

        Public Sub HandleException(title As String, ex As Exception, Optional callMethod As String = Nothing) Implements IExceptionHandler.HandleException
            Failed = True
            Console.Error.WriteLine($"{title} ({callMethod}): {ex}")
        End Sub

        Public Sub HandleException(ex As String) Implements IExceptionHandler.HandleException
            Failed = True
            Console.Error.WriteLine(ex)
        End Sub
    End Class

End Module
