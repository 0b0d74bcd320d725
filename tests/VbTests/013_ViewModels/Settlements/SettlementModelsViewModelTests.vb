Imports HumanResourcesEnums
Imports Models.Assignment
Imports Models.Common
Imports Models.Settlements
Imports ViewModels.Services
Imports ViewModels.Settlements
Imports Xunit

Namespace ViewModelsSettlements
    ''' <summary>
    ''' Drives the settlement models view model against ModelsData, one object that serves as the
    ''' unit of work and as every repository it hands out, so each test reads back what the view
    ''' model wrote or asked for.
    ''' </summary>
    Public Class SettlementModelsViewModelTests

        ''' <summary>
        ''' Builds the view model at visibility level Jeder with three empty collections and loads
        ''' it once. Each test passes its own ModelsData, so no recorded calls or edits carry over
        ''' between tests.
        ''' </summary>
        Private Shared Async Function LoadAsync(data As ModelsData) As Task(Of SettlementModelsViewModel)
            Dim vm As New SettlementModelsViewModel(data, Sichtbarkeitslevel.Jeder, {}, {}, {}, New DataTests.MariaDb.Rethrowing(), enumNamesConverter:=New GermanEnumNamesService())
            Await vm.LoadDataAsync()
            Return vm
        End Function

        <Fact>
        Public Async Function SelectingAModel_ShowsOnlyItsAssignmentsAndTheSourcesItsDataSourceAllows() As Task
            Dim data As New ModelsData()
            ' Loading leaves nothing to save yet; the first model after sorting is selected.
            Dim vm = Await LoadAsync(data)

            ' The models come by SortId; the first is selected.
            Assert.Equal({data.Wages, data.Hours}, vm.SettlementModels)
            Assert.Same(data.Wages, vm.SelectedModel)
            ' GetModelAbsenceTypeAssignments returns both assignments for both loaded ids, and
            ' only Wages' own is shown.
            Assert.Equal({data.WagesAbsence}, vm.AbsenceTypes)
            ' GetCalculationsAsync returns WagesCalculation whatever ids are asked. It shows for
            ' Wages and vanishes for Hours, so the view model matches calculations to the selected
            ' model itself.
            Assert.Equal({data.WagesCalculation}, vm.Calculations.Select(Function(x) x.Calculation))
            ' Both accounts come back from GetAccounts, and only the one whose CategoryId equals
            ' Wages' AccountCategoryId stays.
            Assert.Equal({data.CategoryAccount}, vm.Accounts)
            ' For the data source Verdienst the value sources offered are a simple value and an
            ' average.
            Assert.Equal({AbrechnungsmodellWerteTypen.EinfacherWert, AbrechnungsmodellWerteTypen.Durchschnitt}, vm.ValueSources.Select(Function(x) x.Value).ToArray())
            ' For Verdienst the cost centre sources are none and assignments.
            Assert.Equal({Kostenstellenquellen.Keine, Kostenstellenquellen.Zuordnungen}, vm.CostcenterSources.Select(Function(x) x.Value).ToArray())

            ' Changing the selection rebuilds every dependent list for Hours.
            vm.SelectedModel = data.Hours

            ' Hours has one absence type of its own, so only that assignment shows.
            Assert.Equal({data.HoursAbsence}, vm.AbsenceTypes)
            Assert.Empty(vm.Calculations)
            ' Hours has no account category, so both accounts show. They come back as "B" then
            ' "A", and the view model shows "A" first.
            Assert.Equal({data.CategoryAccount, data.OtherAccount}, vm.Accounts)
            ' The worktime source Arbeitszeiten opens different cost centre sources and a full
            ' list of cost unit sources.
            Assert.Equal({Kostenstellenquellen.Keine, Kostenstellenquellen.Einsatz, Kostenstellenquellen.Zeitdatensatz}, vm.CostcenterSources.Select(Function(x) x.Value).ToArray())
            Assert.Equal({Kostenträgerquellen.Keine, Kostenträgerquellen.Zeitdatensatz, Kostenträgerquellen.ZeitdatensatzGeschäftsfall, Kostenträgerquellen.Einsatz, Kostenträgerquellen.Einsatzgeschäftsfall}, vm.CostUnitSources.Select(Function(x) x.Value).ToArray())
            ' Selecting a model alone is not a change.
            Assert.False(vm.HasChanges)
        End Function

        <Fact>
        Public Async Function EditingTheSelectedModel_MarksItChangedAndAReloadedPickListKeepsTheChoice() As Task
            Dim data As New ModelsData()
            Dim vm = Await LoadAsync(data)

            ' Each setter writes straight into the selected model (Wages) and marks it changed
            ' through the models repository.
            vm.ModelName = "Lohn"
            vm.MoneyAccountId = data.MoneyAccount.AccountUID
            vm.DataSource = AbrechnungsmodellDatenquellen.Fehlzeiten

            Assert.Equal("Lohn", data.Wages.NameLong)
            Assert.Equal(data.MoneyAccount.AccountUID, data.Wages.MoneyAccountId)
            Assert.Equal(AbrechnungsmodellDatenquellen.Fehlzeiten, data.Wages.SourceType)
            ' Distinct folds the repeated marks from the three setters; only Wages is ever marked.
            Assert.Equal({data.Wages}, data.Changed.Distinct())
            Assert.True(vm.HasChanges)
            ' Fehlzeiten counts only the absence types assigned, and has no value type of its own.
            Assert.True(vm.CanAddAbsenceTypes)
            Assert.Empty(vm.ValueSources)

            ' Cleared by hand, so the next step shows whether it sets the flag again.
            vm.HasChanges = False
            ' The new money account list still holds the chosen account, so MoneyAccountId keeps
            ' its value, and keeping it is not recorded as a change.
            vm.MoneyAccounts = {data.MoneyAccount}
            Assert.Equal(data.MoneyAccount.AccountUID, vm.MoneyAccountId)
            Assert.False(vm.HasChanges)
        End Function

        <Fact>
        Public Async Function TheTimeWindow_MovesItsEndToTheNextDayAndSwitchedOffIsTheWholeDay() As Task
            Dim data As New ModelsData()
            Dim vm = Await LoadAsync(data)
            ' Wages is set up with 00:00 to 23:59:59, the same window that switching off writes
            ' later, and it loads with the window off.
            Assert.False(vm.UseTimeInterval)

            vm.UseTimeInterval = True
            ' The end is set before the start: 06:00 ends earlier than the 22:00 start, so once
            ' the start is set the end is moved to the next day.
            vm.IntervalEnd = #06:00:00#
            vm.IntervalStart = #22:00:00#
            Assert.True(data.Wages.IsEndtimeOfFollowDay)

            ' Switching the window off writes the whole day back, 00:00 to 23:59:59, and clears
            ' the next-day flag.
            vm.UseTimeInterval = False
            Assert.Equal(New TimeSpan(0, 0, 0), data.Wages.IntervalStart)
            Assert.Equal(New TimeSpan(23, 59, 59), data.Wages.IntervalEnd)
            Assert.False(vm.IsIntervalEndOnNextDay)
            ' Switching the window on and off counts as a change even though it ends on the whole
            ' day again.
            Assert.True(vm.HasChanges)
        End Function

        <Fact>
        Public Async Function Saving_SavesTheUnitOfWorkOnceAndClearsHasChanges() As Task
            Dim data As New ModelsData()
            Dim vm = Await LoadAsync(data)

            ' Nothing has changed yet, so saving does not reach the unit of work and Saves stays
            ' 0.
            Await vm.SaveChangesAsync()
            Assert.Equal(0, data.Saves)

            ' GetExportOptionsAsync returns none for Wages, so setting an export account creates
            ' new options through Add, carrying the account and the selected model's id.
            vm.ExportMoneyAccountId = data.MoneyAccount.AccountUID
            Assert.Equal(data.MoneyAccount.AccountUID, data.AddedExportOptions.Single().MoneyAccountId)
            Assert.Equal(data.Wages.SettlementModelUID, data.AddedExportOptions.Single().ModelId)
            ' This save follows a change, so it calls SaveChanges.
            Await vm.SaveChangesAsync()

            ' SaveChanges is called exactly once, and the flag is cleared after it.
            Assert.Equal(1, data.Saves)
            Assert.False(vm.HasChanges)
        End Function

        <Fact>
        Public Async Function ShowingDeletedModels_ReloadsThemAndKeepsTheSelection() As Task
            Dim data As New ModelsData()
            Dim vm = Await LoadAsync(data)
            vm.SelectedModel = data.Hours

            ' A property setter cannot be awaited, so the reload is polled up to 200 times at 25
            ' ms, about five seconds, until a third model shows.
            vm.ShowDeleted = True
            For i = 1 To 200
                If vm.SettlementModels.Count = 3 Then Exit For
                Await Task.Delay(25)
            Next

            ' Cancelled has Storno set and SortId 3, so it joins at the end once deleted models
            ' are shown.
            Assert.Equal({data.Wages, data.Hours, data.Cancelled}, vm.SettlementModels)
            ' ModelsData returns the same instances on each call, so the kept selection is the
            ' very same Hours object, and its lists are rebuilt for it.
            Assert.Same(data.Hours, vm.SelectedModel)
            Assert.Equal({data.HoursAbsence}, vm.AbsenceTypes)
        End Function

        ''' <summary>
        ''' Two models, one paid by earnings with an account category and one on worktimes, and a
        ''' cancelled one; each with an absence type, the first with an end value calculation.
        ''' </summary>
        Private Class ModelsData
            Implements ISettlementsUnitOfWork, ISettlementModelsRepository, IAbsenceTypeAssignmentsRepository, IModelDefaultAssignmentsRepository,
                ITypeAssignmentsRepository, ISourceTypesRepository, IEndValueCalculationsRepository, IExportOptionsRepository,
                IModelWageElementAssignmentsRepository, ISurchargeGroupsRepository, IMoneyAccountsRepository, IBookingAccountsRepository

            ''' <summary>
            ''' Shared, so the category id is the same for every instance. It ties Wages to
            ''' CategoryAccount and to no other account.
            ''' </summary>
            Private Shared ReadOnly Category As Guid = Guid.NewGuid
            ''' <summary>
            ''' IntervalStart keeps its default of 00:00, so with the end at 23:59:59 Wages covers
            ''' the whole day.
            ''' </summary>
            Public ReadOnly Wages As New SettlementModel With {.SettlementModelUID = Guid.NewGuid, .NameLong = "Verdienst", .SortId = 1,
                .SourceType = AbrechnungsmodellDatenquellen.Verdienst, .AccountCategoryId = Category, .IntervalEnd = New TimeSpan(23, 59, 59)}
            Public ReadOnly Hours As New SettlementModel With {.SettlementModelUID = Guid.NewGuid, .NameLong = "Stunden", .SortId = 2,
                .SourceType = AbrechnungsmodellDatenquellen.Arbeitszeiten}
            ''' <summary>
            ''' Storno marks the model as deleted, and GetAll leaves it out unless showDeleted is
            ''' True.
            ''' </summary>
            Public ReadOnly Cancelled As New SettlementModel With {.SettlementModelUID = Guid.NewGuid, .NameLong = "Alt", .SortId = 3, .Storno = True}
            ''' <summary>
            ''' Each model gets one absence assignment, linked by ModelUID.
            ''' </summary>
            Public ReadOnly WagesAbsence As New AbsenceTypeAssignment With {.AssignmentUID = Guid.NewGuid, .ModelUID = Wages.SettlementModelUID}
            Public ReadOnly HoursAbsence As New AbsenceTypeAssignment With {.AssignmentUID = Guid.NewGuid, .ModelUID = Hours.SettlementModelUID}
            Public ReadOnly WagesCalculation As New EndValueCalculation With {.Id = Guid.NewGuid, .ModelId = Wages.SettlementModelUID, .Value = 2}
            Public ReadOnly CategoryAccount As New BookingAccount With {.Id = Guid.NewGuid, .CategoryId = Category, .Name = "A"}
            Public ReadOnly OtherAccount As New BookingAccount With {.Id = Guid.NewGuid, .CategoryId = Guid.NewGuid, .Name = "B"}
            Public ReadOnly MoneyAccount As New MoneyAccount With {.AccountUID = Guid.NewGuid, .Name = "Kasse"}
            ''' <summary>
            ''' Calls from the view model are recorded here so the tests can check what was marked
            ''' and added.
            ''' </summary>
            Public ReadOnly Changed As New List(Of SettlementModel), AddedExportOptions As New List(Of ModelExportOptions)
            ''' <summary>
            ''' Counts the calls to SaveChanges.
            ''' </summary>
            Public Saves As Integer

            ''' <summary>
            ''' Every repository property returns Me, so all repositories the view model asks for
            ''' share these fields.
            ''' </summary>
            Private ReadOnly Property Models As ISettlementModelsRepository Implements ISettlementsUnitOfWork.Models
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property AbsenceTypeAssignments As IAbsenceTypeAssignmentsRepository Implements ISettlementsUnitOfWork.AbsenceTypeAssignments
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property DefaultAssignments As IModelDefaultAssignmentsRepository Implements ISettlementsUnitOfWork.DefaultAssignments
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property TypeAssignments As ITypeAssignmentsRepository Implements ISettlementsUnitOfWork.TypeAssignments
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property SourceTypes As ISourceTypesRepository Implements ISettlementsUnitOfWork.SourceTypes
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property EndValueCalculations As IEndValueCalculationsRepository Implements ISettlementsUnitOfWork.EndValueCalculations
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property ExportOptions As IExportOptionsRepository Implements ISettlementsUnitOfWork.ExportOptions
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property ModelWageElementAssignments As IModelWageElementAssignmentsRepository Implements ISettlementsUnitOfWork.ModelWageElementAssignments
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property SurchargeGroups As ISurchargeGroupsRepository Implements ISettlementsUnitOfWork.SurchargeGroups
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property MoneyAccounts As IMoneyAccountsRepository Implements ISettlementsUnitOfWork.MoneyAccounts
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property BookingAccounts As IBookingAccountsRepository Implements ISettlementsUnitOfWork.BookingAccounts
                Get
                    Return Me
                End Get
            End Property

            ''' <summary>
            ''' Models with Storno set appear only when showDeleted is True.
            ''' </summary>
            Private Function GetAll(Optional showDeleted As Boolean = False) As IEnumerable(Of SettlementModel) Implements ISettlementModelsRepository.GetAll
                ' Out of order, so the view model's sorting shows.
                Return {Hours, Wages, Cancelled}.Where(Function(x) showDeleted OrElse Not x.Storno)
            End Function
            Private Sub MarkModelChanged(model As SettlementModel) Implements ISettlementModelsRepository.MarkAsChanged
                Changed.Add(model)
            End Sub
            ''' <summary>
            ''' Filters by the requested ids, so the view model sees only the assignments of the
            ''' models it loaded.
            ''' </summary>
            Private Function GetModelAbsenceTypeAssignments(modelIds As IEnumerable(Of Guid)) As IEnumerable(Of AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.GetModelAbsenceTypeAssignments
                Return {WagesAbsence, HoursAbsence}.Where(Function(x) modelIds.Contains(x.ModelUID))
            End Function
            ''' <summary>
            ''' Ignores the ids and always returns the Wages calculation, leaving the matching to
            ''' the view model.
            ''' </summary>
            Private Function GetCalculationsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of EndValueCalculation)) Implements IEndValueCalculationsRepository.GetCalculationsAsync
                Return Task.FromResult(Of IList(Of EndValueCalculation))({WagesCalculation})
            End Function
            ''' <summary>
            ''' Ignores all arguments and returns "B" before "A", so any order the view model shows
            ''' is its own.
            ''' </summary>
            Private Function GetAccounts(companies As IEnumerable(Of Guid), visibilityLevel As Sichtbarkeitslevel, Optional getInactive As Boolean = False) As IList(Of BookingAccount) Implements IBookingAccountsRepository.GetAccounts
                Return {OtherAccount, CategoryAccount}
            End Function
            Private Function GetMoneyAccounts(forDay As Date?, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), visibilityLevel As Sichtbarkeitslevel) As IEnumerable(Of MoneyAccount) Implements IMoneyAccountsRepository.GetMoneyAccounts
                Return {MoneyAccount}
            End Function
            ''' <summary>
            ''' Records each export option added, for the export account test.
            ''' </summary>
            Private Sub AddOptions(options As ModelExportOptions) Implements IExportOptionsRepository.Add
                AddedExportOptions.Add(options)
            End Sub
            ''' <summary>
            ''' Only counts the call; nothing is written anywhere.
            ''' </summary>
            Private Sub SaveChanges() Implements ISettlementsUnitOfWork.SaveChanges
                Saves += 1
            End Sub

#Region "nothing assigned"
            ''' <summary>
            ''' One method serves both the type assignment and the source type repository, whose
            ''' GetModelAssignments have the same signature, and it returns a new empty list each
            ''' time.
            ''' </summary>
            Private Function GetTypeAssignments(modelIds As IEnumerable(Of Guid)) As IList(Of TypeAssignment) Implements ITypeAssignmentsRepository.GetModelAssignments, ISourceTypesRepository.GetModelAssignments
                Return New List(Of TypeAssignment)
            End Function
            Private Function GetDefaultAssignments(modelIds As IEnumerable(Of Guid)) As IEnumerable(Of ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.GetModelAssignments
                Return {}
            End Function
            Private Function GetExportOptionsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetExportOptionsAsync
                Return Task.FromResult(Of IList(Of ModelExportOptions))(New List(Of ModelExportOptions))
            End Function
            Private Function GetAssignmentsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelWageElementAssignment)) Implements IModelWageElementAssignmentsRepository.GetAssignmentsAsync
                Return Task.FromResult(Of IList(Of ModelWageElementAssignment))(New List(Of ModelWageElementAssignment))
            End Function
            Private Function GetCurrentGroups() As IList(Of SurchargeGroup) Implements ISurchargeGroupsRepository.GetCurrentGroups
                Return New List(Of SurchargeGroup)
            End Function
#End Region

#Region "not asked for by the settlement models view model"
            ''' <summary>
            ''' These properties are never set and return Nothing.
            ''' </summary>
            Private ReadOnly Property Batches As IBatchesRepository Implements ISettlementsUnitOfWork.Batches
            Private ReadOnly Property Bookings As Models.Cashbook.IBookingsRepository Implements ISettlementsUnitOfWork.Bookings
            Private ReadOnly Property Businesses As IBusinessesRepository Implements ISettlementsUnitOfWork.Businesses
            Private ReadOnly Property Categories As ICategoriesRepository Implements ISettlementsUnitOfWork.Categories
            Private ReadOnly Property Companies As ICompaniesRepository Implements ISettlementsUnitOfWork.Companies
            Private ReadOnly Property Departments As IDepartmentsRepository Implements ISettlementsUnitOfWork.Departments
            Private ReadOnly Property EmploymentGroups As IEmploymentGroupsRepository Implements ISettlementsUnitOfWork.EmploymentGroups
            Private ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ISettlementsUnitOfWork.Employments
            Private ReadOnly Property Groups As IGroupsRepository Implements ISettlementsUnitOfWork.Groups
            Private ReadOnly Property Holidays As IHolidaysRepository Implements ISettlementsUnitOfWork.Holidays
            Private ReadOnly Property ModelResults As IModelResultsRepository Implements ISettlementsUnitOfWork.ModelResults
            Private ReadOnly Property Types As ITypesRepository Implements ISettlementsUnitOfWork.Types
            Private ReadOnly Property Worktimes As IWorktimesRepository Implements ISettlementsUnitOfWork.Worktimes
            ''' <summary>
            ''' One empty method stands for ClearChanges on the unit of work and on nine of the
            ''' repositories.
            ''' </summary>
            Private Sub ClearChanges() Implements ISettlementsUnitOfWork.ClearChanges, ISettlementModelsRepository.ClearChanges, IAbsenceTypeAssignmentsRepository.ClearChanges,
                IModelDefaultAssignmentsRepository.ClearChanges, ITypeAssignmentsRepository.ClearChanges, ISourceTypesRepository.ClearChanges, IEndValueCalculationsRepository.ClearChanges,
                IExportOptionsRepository.ClearChanges, IModelWageElementAssignmentsRepository.ClearChanges, ISurchargeGroupsRepository.ClearChanges
            End Sub
            ''' <summary>
            ''' The add, delete and mark-changed members from here on do nothing, so Changed holds
            ''' only model marks and AddedExportOptions only export option adds.
            ''' </summary>
            Private Sub AddModel(model As SettlementModel) Implements ISettlementModelsRepository.Add
            End Sub
            Private Sub DeleteModel(model As SettlementModel) Implements ISettlementModelsRepository.Delete
            End Sub
            Private Sub AddAbsence(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.Add
            End Sub
            Private Sub DeleteAbsence(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.Delete
            End Sub
            Private Sub MarkAbsenceChanged(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.MarkAsChanged
            End Sub
            Private Sub AddDefault(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.Add
            End Sub
            Private Sub DeleteDefault(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.Delete
            End Sub
            Private Sub MarkDefaultChanged(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.MarkAsChanged
            End Sub
            ''' <summary>
            ''' Returns Nothing for any id.
            ''' </summary>
            Private Function GetAssignment(assignmentId As Guid) As ModelDefaultAssignment Implements IModelDefaultAssignmentsRepository.GetAssignment
                Return Nothing
            End Function
            Private Sub AddType(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.Add, ISourceTypesRepository.Add
            End Sub
            Private Sub DeleteType(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.Delete, ISourceTypesRepository.Delete
            End Sub
            Private Sub MarkTypeChanged(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.MarkAsChanged, ISourceTypesRepository.MarkAsChanged
            End Sub
            Private Sub AddCalculation(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.Add
            End Sub
            Private Sub DeleteCalculation(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.Delete
            End Sub
            Private Sub MarkCalculationChanged(calculation As EndValueCalculation) Implements IEndValueCalculationsRepository.MarkAsChanged
            End Sub
            Private Sub DeleteOptions(options As ModelExportOptions) Implements IExportOptionsRepository.Delete
            End Sub
            Private Sub MarkOptionsChanged(options As ModelExportOptions) Implements IExportOptionsRepository.MarkAsChanged
            End Sub
            Private Function GetAllExportOptionsAsync() As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetAllExportOptionsAsync
                Return Nothing
            End Function
            Private Sub AddWageElement(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.Add
            End Sub
            Private Sub DeleteWageElement(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.Delete
            End Sub
            Private Sub MarkWageElementChanged(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.MarkAsChanged
            End Sub
            Private Sub AddGroup(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Add
            End Sub
            Private Sub DeleteGroup(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Delete
            End Sub
            Private Sub MarkGroupChanged(group As SurchargeGroup) Implements ISurchargeGroupsRepository.MarkAsChanged
            End Sub
#End Region
        End Class
    End Class
End Namespace
