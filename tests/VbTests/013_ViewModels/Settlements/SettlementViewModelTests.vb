Imports HumanResourcesEnums
Imports HumanResourcesEnums.Settlements
Imports Models.Assignment
Imports Booking = Models.Cashbook.Booking
Imports IBookingsRepository = Models.Cashbook.IBookingsRepository
Imports Models.Common
Imports Models.Holidays
Imports Models.Settlements
Imports ViewModels.Services
Imports ViewModels.Settlements
Imports ViewModels.Settlements.Commands
Imports Xunit

Namespace ViewModelsSettlements
    ''' <summary>
    ''' Drives the settlement view model against a hand-built data set instead of a database.
    ''' Afterwards, each repository call it made can be checked through the lists the fake fills.
    ''' </summary>
    Public Class SettlementViewModelTests

        ''' <summary>
        ''' Follows the whole recalculation path: load a batch, recompute the one employment's
        ''' result from its worktime, update the stored result in place, and change its existing
        ''' booking rather than add a new one.
        ''' </summary>
        <Fact>
        Public Async Function RecalculatingASettlement_UpdatesItsStoredResultAndRebooksTheResultsBooking() As Task
            Dim data As New SettlementData()
            ' The same SettlementData object is passed both as the unit of work and as the
            ' employment query. Every lookup the view model makes therefore lands in the fake
            ' below and is answered from its fixed fields.
            Dim vm As New SettlementViewModel(data, Guid.NewGuid, {}, New DataTests.MariaDb.Rethrowing(), enumNamesConverter:=New GermanEnumNamesService(), getCalculationDataCommand:=data)

            ' Selecting the batch starts the load from a property setter, which the test cannot
            ' await; that is why the next line polls.
            vm.SelectedBatch = data.Batch
            ' The summary is only set once the batch's results have loaded, so its appearance
            ' marks the end of the load.
            Await WaitFor(Function() vm.ModelResultsSummary IsNot Nothing)
            ' The fake returns a single employment, so that employment must become the selected
            ' settlement.
            Assert.Equal(data.Employment.Id, vm.SelectedSettlement.EmploymentId)
            ' Before recalculation the summary shows the stored result's old value of 1, not the 6
            ' the worktime yields. Loading therefore shows stored results as they are, without
            ' recalculating them.
            Assert.Equal(1D, vm.ModelResultsSummary.Single().TotalValue)

            Await vm.RecalculateSelectedSettlementAsync()

            ' 4 hours at factor 1.5; the stored result keeps its id and its booking is re-booked.
            Assert.Equal(6D, data.Result.FactoredValue)
            ' Exactly one MarkAsChanged call, for the stored result object itself. AddResult is a
            ' no-op in the fake, so this list is what shows that the existing result was updated.
            Assert.Equal({data.Result}, data.ChangedResults)
            ' RealValue is a Single, hence 6.0F, and it follows the new factored value of 4 × 1.5.
            Assert.Equal(6.0F, data.Booking.RealValue)
            ' The booking returned by GetSettlementBookings is marked changed and nothing is
            ' added, so the booking of the earlier run is reused.
            Assert.Equal({data.Booking}, data.ChangedBookings)
            Assert.Empty(data.AddedBookings)
            ' Holidays are asked for the employment's business only. The fake answers with empty
            ' sets, so no day of the worktime counts as a holiday.
            Assert.Equal({data.Employment.BusinessId}, data.HolidayBusinesses)
            ' The summary is rebuilt from the recalculated result: 1 before, 6 after.
            Assert.Equal(6D, vm.ModelResultsSummary.Single().TotalValue)
            ' The single worktime counts as used; it is in state Ausgewählt and lies inside the
            ' model's day and time window.
            Assert.Equal(1, vm.EmploymentSummary.UsedWorktimes)
            ' After recalculation there are pending changes, even though the fake's SaveChanges
            ' does nothing.
            Assert.True(vm.CanSaveChanges)
        End Function

        <Fact>
        Public Sub WithoutAnEnumNamesService_TheBatchStatesAreStillListed()
            ' Built without an enum names service and without the employment query.
            Dim vm As New SettlementViewModel(New SettlementData(), Guid.NewGuid, {})
            ' One entry per value of AbrechnungslaufStatuswerte is expected even when no
            ' translated names are available.
            Assert.Equal([Enum].GetValues(GetType(AbrechnungslaufStatuswerte)).Length, vm.BatchStates.Count)
        End Sub

        ''' <summary>
        ''' Polls the condition every 25 ms, up to 200 times (roughly five seconds), for background
        ''' work started by a property setter.
        ''' </summary>
        Private Shared Async Function WaitFor(condition As Func(Of Boolean)) As Task
            For i = 1 To 200
                If condition() Then Return
                Await Task.Delay(25)
            Next
            ' Reached only if the condition stayed false on all 200 checks, so a stuck load fails
            ' the test instead of hanging it.
            Throw New TimeoutException()
        End Function

        ''' <summary>
        ''' One batch of March with one employment that worked four hours under a model booked to an
        ''' account, its result of an earlier run and the booking made for that result.
        ''' </summary>
        Private Class SettlementData
            Implements ISettlementsUnitOfWork, IModelResultsRepository, Models.Common.IHolidaysRepository, IBookingsRepository,
                ISurchargeGroupsRepository, IExportOptionsRepository, IGetEmploymentsCommand

            ''' <summary>
            ''' The batch id is the key that GetResults and GetSettlementBookings compare against;
            ''' any other id gets an empty answer. Its interval, March 2024, contains the worktime
            ''' on the 4th.
            ''' </summary>
            Public ReadOnly Batch As New Batch With {.Id = Guid.NewGuid, .CompanyId = Guid.NewGuid, .Name = "03/2024", .IntervalStart = #2024-03-01#, .IntervalEnd = #2024-03-31#}
            ''' <summary>
            ''' Takes hours from worktimes at a fixed factor of 1.5, on every weekday from 00:00 to
            ''' 23:59. The 08:00–12:00 worktime falls fully inside, giving 4 × 1.5 = 6.
            ''' </summary>
            Public ReadOnly Model As New SettlementModel With {
                .SettlementModelUID = Guid.NewGuid, .NameLong = "Stunden", .SourceType = AbrechnungsmodellDatenquellen.Arbeitszeiten,
                .ValueType = AbrechnungsmodellWerteTypen.Stunden, .FactorSource = AbrechnungsmodellFaktorquellen.Fix, .Valuefactor = 1.5F,
                .Mo = True, .Tu = True, .We = True, .Th = True, .Fr = True, .Sa = True, .Su = True,
                .IntervalStart = New TimeSpan(0, 0, 0), .IntervalEnd = New TimeSpan(23, 59, 0)}
            ''' <summary>
            ''' One worktime of 4 hours on 4 March, in state Ausgewählt; the model assignment is
            ''' attached in the constructor.
            ''' </summary>
            Public ReadOnly Employment As New Models.Settlements.Employment With {.Id = Guid.NewGuid, .BusinessId = Guid.NewGuid, .LastName = "Huber",
                .Worktimes = New List(Of Worktime) From {New Worktime With {.Id = Guid.NewGuid, .State = ZeitenStatusEinsatz.Ausgewählt,
                    .WorkStart = #2024-03-04 08:00#, .WorkEnd = #2024-03-04 12:00#, .WorkedHours = 4}}}
            ''' <summary>
            ''' The outcome of an earlier run, linked to the batch, employment and model. Its values
            ''' of 1 differ from the 6 a recalculation gives, so any change shows in the assertions.
            ''' </summary>
            Public ReadOnly Result As New ModelResult With {.ResultId = Guid.NewGuid, .BatchId = Batch.Id, .EmploymentId = Employment.Id,
                .ModelId = Model.SettlementModelUID, .ModelColor = 1, .Value = 1, .FactoredValue = 1}
            ''' <summary>
            ''' SettlementId holds the result's id, which ties this booking to the stored result;
            ''' its RealValue of 1 matches the old result.
            ''' </summary>
            Public ReadOnly Booking As New Booking With {.BookingUID = Guid.NewGuid, .SettlementBatchId = Batch.Id, .SettlementId = Result.ResultId, .RealValue = 1}
            ''' <summary>
            ''' Filled in call order by the MarkAsChanged and Add implementations below; the test
            ''' reads them after recalculation.
            ''' </summary>
            Public ReadOnly ChangedResults As New List(Of ModelResult), ChangedBookings As New List(Of Booking), AddedBookings As New List(Of Booking)
            ''' <summary>
            ''' Set by GetHolidaysByBusiness; it stays Nothing if holidays are never requested.
            ''' </summary>
            Public HolidayBusinesses As IEnumerable(Of Guid)

            Public Sub New()
                ' Runs after all field initializers, so Model and Employment already exist when
                ' the assignment links them.
                Employment.AssignedModels = {New ModelAssignment With {.Model = Model, .EmploymentId = Employment.Id}}
            End Sub

            ''' <summary>
            ''' This and the following repository properties all return this same object. Every call
            ''' made through the unit of work therefore reaches the recording methods below.
            ''' </summary>
            Private ReadOnly Property ModelResults As IModelResultsRepository Implements ISettlementsUnitOfWork.ModelResults
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements ISettlementsUnitOfWork.Holidays
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property Bookings As IBookingsRepository Implements ISettlementsUnitOfWork.Bookings
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property SurchargeGroups As ISurchargeGroupsRepository Implements ISettlementsUnitOfWork.SurchargeGroups
                Get
                    Return Me
                End Get
            End Property
            Private ReadOnly Property ExportOptions As IExportOptionsRepository Implements ISettlementsUnitOfWork.ExportOptions
                Get
                    Return Me
                End Get
            End Property

            Private Function GetResults(batchId As Guid) As IEnumerable(Of ModelResult) Implements IModelResultsRepository.GetResults
                ' Returns the Result field itself, so changes the view model makes to it are
                ' visible through data.Result.
                Return If(batchId = Batch.Id, {Result}, {})
            End Function
            ''' <summary>
            ''' Records the object, not a copy, so the test can compare it by reference with
            ''' data.Result.
            ''' </summary>
            Private Sub MarkResultChanged(result As ModelResult) Implements IModelResultsRepository.MarkAsChanged
                ChangedResults.Add(result)
            End Sub
            Private Function GetHolidaysByBusiness(businesses As IEnumerable(Of Guid), startDate As Date, endDate As Date) As HolidaysResult Implements Models.Common.IHolidaysRepository.GetHolidaysByBusiness
                ' Copies the businesses into a list before the call returns. The returned maps are
                ' empty, so no date is a holiday.
                HolidayBusinesses = businesses.ToList()
                Return New HolidaysResult With {.Holidays1 = New Dictionary(Of Guid, HashSet(Of Date)), .Holidays2 = New Dictionary(Of Guid, HashSet(Of Date))}
            End Function
            Private Function GetSettlementBookings(batchId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetSettlementBookings
                ' Returns the Booking field itself, so the test can read the RealValue the view
                ' model wrote into it.
                Return If(batchId = Batch.Id, {Booking}, {})
            End Function
            ''' <summary>
            ''' Records each booking marked changed; the test expects exactly the one stored
            ''' booking.
            ''' </summary>
            Private Sub MarkBookingChanged(booking As Booking) Implements IBookingsRepository.MarkAsChanged
                ChangedBookings.Add(booking)
            End Sub
            ''' <summary>
            ''' Records each new booking; the test expects none.
            ''' </summary>
            Private Sub AddBooking(booking As Booking) Implements IBookingsRepository.Add
                AddedBookings.Add(booking)
            End Sub
            Private Function GetCurrentGroups() As IList(Of SurchargeGroup) Implements ISurchargeGroupsRepository.GetCurrentGroups
                ' No surcharge groups exist in this data set.
                Return {}
            End Function
            Private Function GetAllExportOptionsAsync() As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetAllExportOptionsAsync
                ' The test model's only export options, with target Buchung and fresh account ids
                ' for the booking and money accounts.
                Return Task.FromResult(Of IList(Of ModelExportOptions))({New ModelExportOptions With {.ModelId = Model.SettlementModelUID,
                    .Target = ModelTargets.Buchung, .AccountId = Guid.NewGuid, .MoneyAccountId = Guid.NewGuid}})
            End Function
            Private Function GetEmployments(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, settlementTypeId As Guid?) As IList(Of Models.Settlements.Employment) Implements IGetEmploymentsCommand.GetEmployments
                ' Answers only when the employment's id is among those asked for; otherwise the
                ' list is empty.
                Return If(employmentIds.Contains(Employment.Id), {Employment}, {})
            End Function
            Private Function GetCompanyEmployments(companyId As Guid, categories As IEnumerable(Of MitarbeiterKategorie), intervalStart As Date, intervalEnd As Date, exclude As IEnumerable(Of Guid), settlementTypeId As Guid?) As IList(Of Models.Settlements.Employment) Implements IGetEmploymentsCommand.GetEmployments
                ' Ignores every filter and returns the one employment.
                Return {Employment}
            End Function

#Region "not asked for by the settlement view model"
            ''' <summary>
            ''' The properties of this region are left Nothing, and its methods do nothing or return
            ''' Nothing.
            ''' </summary>
            Private ReadOnly Property AbsenceTypeAssignments As IAbsenceTypeAssignmentsRepository Implements ISettlementsUnitOfWork.AbsenceTypeAssignments
            Private ReadOnly Property Batches As IBatchesRepository Implements ISettlementsUnitOfWork.Batches
            Private ReadOnly Property BookingAccounts As IBookingAccountsRepository Implements ISettlementsUnitOfWork.BookingAccounts
            Private ReadOnly Property Businesses As IBusinessesRepository Implements ISettlementsUnitOfWork.Businesses
            Private ReadOnly Property Categories As ICategoriesRepository Implements ISettlementsUnitOfWork.Categories
            Private ReadOnly Property Companies As ICompaniesRepository Implements ISettlementsUnitOfWork.Companies
            Private ReadOnly Property DefaultAssignments As IModelDefaultAssignmentsRepository Implements ISettlementsUnitOfWork.DefaultAssignments
            Private ReadOnly Property Departments As IDepartmentsRepository Implements ISettlementsUnitOfWork.Departments
            Private ReadOnly Property EmploymentGroups As IEmploymentGroupsRepository Implements ISettlementsUnitOfWork.EmploymentGroups
            Private ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ISettlementsUnitOfWork.Employments
            Private ReadOnly Property EndValueCalculations As IEndValueCalculationsRepository Implements ISettlementsUnitOfWork.EndValueCalculations
            Private ReadOnly Property Groups As IGroupsRepository Implements ISettlementsUnitOfWork.Groups
            Private ReadOnly Property Models As ISettlementModelsRepository Implements ISettlementsUnitOfWork.Models
            Private ReadOnly Property ModelWageElementAssignments As IModelWageElementAssignmentsRepository Implements ISettlementsUnitOfWork.ModelWageElementAssignments
            Private ReadOnly Property MoneyAccounts As IMoneyAccountsRepository Implements ISettlementsUnitOfWork.MoneyAccounts
            Private ReadOnly Property SourceTypes As ISourceTypesRepository Implements ISettlementsUnitOfWork.SourceTypes
            Private ReadOnly Property TypeAssignments As ITypeAssignmentsRepository Implements ISettlementsUnitOfWork.TypeAssignments
            Private ReadOnly Property Types As ITypesRepository Implements ISettlementsUnitOfWork.Types
            Private ReadOnly Property Worktimes As IWorktimesRepository Implements ISettlementsUnitOfWork.Worktimes
            ''' <summary>
            ''' One no-op serves ClearChanges of five interfaces, so nothing the fake recorded is
            ''' ever wiped.
            ''' </summary>
            Private Sub ClearChanges() Implements ISettlementsUnitOfWork.ClearChanges, IModelResultsRepository.ClearChanges, IBookingsRepository.ClearChanges, ISurchargeGroupsRepository.ClearChanges, IExportOptionsRepository.ClearChanges
            End Sub
            ''' <summary>
            ''' No-op shared by the unit of work and the booking repository; nothing is persisted.
            ''' </summary>
            Private Sub SaveChanges() Implements ISettlementsUnitOfWork.SaveChanges, IBookingsRepository.SaveChanges
            End Sub
            ''' <summary>
            ''' Ignored, so an added result would leave no trace in any recorded list.
            ''' </summary>
            Private Sub AddResult(result As ModelResult) Implements IModelResultsRepository.Add
            End Sub
            Private Sub AddRange(models As IEnumerable(Of ModelResult)) Implements IModelResultsRepository.AddRange
            End Sub
            Private Sub DeleteResult(result As ModelResult) Implements IModelResultsRepository.Delete
            End Sub
            Private Function GetHolidays(businesses As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Holiday) Implements Models.Common.IHolidaysRepository.GetHolidays
                Return Nothing
            End Function
            Private Function GetEmploymentHolidays(employmentUID As Guid, intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Holiday) Implements Models.Common.IHolidaysRepository.GetEmploymentHolidays
                Return Nothing
            End Function
            Private Sub DeleteBooking(booking As Booking) Implements IBookingsRepository.Delete
            End Sub
            Private Function GetBooking(id As Guid) As Booking Implements IBookingsRepository.GetBooking
                Return Nothing
            End Function
            Private Function GetDayBookings(day As Date, moneyAccounts As IEnumerable(Of Guid)) As IList(Of Booking) Implements IBookingsRepository.GetDayBookings
                Return Nothing
            End Function
            Private Function GetEmploymentBookingsAsync(employmentId As Guid, intervalStart As Date, intervalEnd As Date) As Task(Of IList(Of Booking)) Implements IBookingsRepository.GetEmploymentBookingsAsync
                Return Nothing
            End Function
            Private Function GetEventBookings(eventId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetEventBookings
                Return Nothing
            End Function
            Private Function GetProjectBookings(projectId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetProjectBookings
                Return Nothing
            End Function
            Private Function GetTeamBookings(teamId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetTeamBookings
                Return Nothing
            End Function
            Private Sub AddGroup(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Add
            End Sub
            Private Sub DeleteGroup(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Delete
            End Sub
            Private Sub MarkGroupChanged(group As SurchargeGroup) Implements ISurchargeGroupsRepository.MarkAsChanged
            End Sub
            Private Sub AddOptions(options As ModelExportOptions) Implements IExportOptionsRepository.Add
            End Sub
            Private Sub DeleteOptions(options As ModelExportOptions) Implements IExportOptionsRepository.Delete
            End Sub
            Private Sub MarkOptionsChanged(options As ModelExportOptions) Implements IExportOptionsRepository.MarkAsChanged
            End Sub
            Private Function GetExportOptionsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetExportOptionsAsync
                Return Nothing
            End Function
            Private Function GetEmployment(employmentId As Guid, intervalStart As Date, intervalEnd As Date, settlementTypeId As Guid?) As Models.Settlements.Employment Implements IGetEmploymentsCommand.GetEmployment
                Return Nothing
            End Function
#End Region
        End Class
    End Class
End Namespace
