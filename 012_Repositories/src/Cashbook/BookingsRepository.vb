' Loads cashbook bookings from the database, merges them with local edits that are not yet saved,
' and writes pending edits back. Every read goes through the private GetBookings, which opens a
' fresh context from the factory and projects matching rows into Booking objects in one query. It
' then fills in names, colors and sort ids of linked categories, groups, partners and projects,
' with one extra query per kind. Each public query then passes its result to HandleLocalChanges
' together with the same filter written against Booking properties, so the two filters must be
' changed together. Writes read the pending _changed, _deleted and _added collections: SaveChanges
' applies them to a new context, commits, and only then clears them.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports ExtensionMethods
Imports Models.Cashbook
Imports ViewModels

Namespace Cashbook
    Partial Public Class BookingsRepository : Inherits RepositoryBase(Of Booking)
        Implements IBookingsRepository

        ''' <summary>
        ''' Holds a factory rather than a context: each read or save invokes it for a new context
        ''' and disposes that context in a Using block, so no context lives longer than one call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejects a missing factory at construction, so the failure surfaces here rather than
            ' on the first query or save.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Add, Delete and MarkAsChanged only forward to the base implementation; the overrides
        ''' exist so that the interface members map onto it.
        ''' </summary>
        Public Overrides Sub Add(booking As Booking) Implements IBookingsRepository.Add
            MyBase.Add(booking)
        End Sub

        Public Overrides Sub Delete(booking As Booking) Implements IBookingsRepository.Delete
            MyBase.Delete(booking)
        End Sub

        Public Overrides Sub MarkAsChanged(booking As Booking) Implements IBookingsRepository.MarkAsChanged
            MyBase.MarkAsChanged(booking)
        End Sub

        Public Function GetBooking(id As Guid) As Booking Implements IBookingsRepository.GetBooking
            ' Pending changed copies are searched first, then pending additions, so a booking
            ' edited but not yet saved is returned in its local state; the database is asked only
            ' when neither collection holds the id.
            Dim result As Booking = _changed.FirstOrDefault(Function(x) x.BookingUID = id)
            If result Is Nothing Then result = _added.FirstOrDefault(Function(x) x.BookingUID = id)
            If result Is Nothing Then
                Using context = _contextFactory.Invoke()
                    ' The id filter runs in SQL, and FirstOrDefault yields Nothing when no row has
                    ' that id. Unlike the list queries below, this filter does not exclude rows
                    ' with Storniert set.
                    result = GetBookings(Function(x) x.BuchungUID = id).FirstOrDefault(Function(x) x.BookingUID = id)
                End Using
            End If
            Return result
        End Function

        Public Function GetDayBookings(day As Date, moneyAccounts As IEnumerable(Of Guid)) As IList(Of Booking) Implements IBookingsRepository.GetDayBookings
            ' A null or empty account list returns an empty array at once, without opening a
            ' context.
            If moneyAccounts Is Nothing OrElse moneyAccounts.Count = 0 Then Return {}
            ' Contains on the account list becomes an IN condition in SQL. Rows with Storniert set
            ' are excluded, which matches the IsDeleted check in the local filter because
            ' GetBookings copies Storniert into IsDeleted.
            Dim result = GetBookings(Function(x) x.Buchungsdatum = day AndAlso moneyAccounts.Contains(x.GeldKontoUID) AndAlso Not x.Storniert)
            ' HandleLocalChanges receives the key selector and the same criteria expressed on
            ' Booking, so pending local bookings are judged by the same rules as stored rows.
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) x.Day = day AndAlso moneyAccounts.Contains(x.MoneyAccountUID) AndAlso Not x.IsDeleted)
            Return result
        End Function

        Public Async Function GetEmploymentBookingsAsync(employmentId As Guid, intervalStart As Date, intervalEnd As Date) As Task(Of IList(Of Booking)) Implements IBookingsRepository.GetEmploymentBookingsAsync
            ' Task.Run moves the synchronous query off the caller's thread. ConfigureAwait(False)
            ' lets HandleLocalChanges continue without the caller's synchronization context. Both
            ' interval bounds are inclusive, so a booking dated exactly intervalStart or
            ' intervalEnd is returned.
            Dim result = Await Task.Run(Function() GetBookings(Function(x) x.BeschäftigungUID = employmentId AndAlso x.Buchungsdatum >= intervalStart AndAlso x.Buchungsdatum <= intervalEnd AndAlso Not x.Storniert)).ConfigureAwait(False)
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) x.EmploymentUID = employmentId AndAlso Not x.IsDeleted AndAlso x.Day >= intervalStart AndAlso x.Day <= intervalEnd)
            Return result
        End Function

        Public Function GetEventBookings(eventId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetEventBookings
            ' A booking belongs to the event only when LinkTyp is Event and LinkUID equals
            ' eventId. The IsNot Nothing check comes before .Value so that bookings without a link
            ' fail the test instead of being dereferenced.
            Dim result = GetBookings(Function(x) x.LinkTyp = HumanResourcesEnums.BuchungLinkTypen.Event AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = eventId AndAlso Not x.Storniert)
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) x.LinkType = HumanResourcesEnums.BuchungLinkTypen.Event AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = eventId AndAlso Not x.IsDeleted)
            Return result
        End Function

        Public Function GetProjectBookings(projectId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetProjectBookings
            ' A booking counts for the project in either of two ways: it is linked to the project
            ' through LinkTyp and LinkUID, or its KundenprojektUID equals projectId. A row that
            ' meets both conditions is still returned only once, because the filter runs per row.
            Dim result = GetBookings(Function(x) ((x.LinkTyp = HumanResourcesEnums.BuchungLinkTypen.Project AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = projectId) OrElse (x.KundenprojektUID IsNot Nothing AndAlso x.KundenprojektUID.Value = projectId)) AndAlso Not x.Storniert)
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) ((x.LinkType = HumanResourcesEnums.BuchungLinkTypen.Project AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = projectId) OrElse (x.ProjectUID IsNot Nothing AndAlso x.ProjectUID.Value = projectId)) AndAlso Not x.IsDeleted)
            Return result
        End Function

        Public Function GetSettlementBookings(batchId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetSettlementBookings
            ' batchId is compared with LaufUID of the related Abrechnungen row, not with
            ' AbrechnungUID itself. The local side uses SettlementBatchId for the same test.
            Dim result = GetBookings(Function(x) x.AbrechnungUID IsNot Nothing AndAlso x.Abrechnungen.LaufUID = batchId AndAlso Not x.Storniert)
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) x.SettlementBatchId IsNot Nothing AndAlso x.SettlementBatchId.Value = batchId AndAlso Not x.IsDeleted)
            Return result
        End Function

        Public Function GetTeamBookings(teamId As Guid) As IList(Of Booking) Implements IBookingsRepository.GetTeamBookings
            ' Same pattern as GetEventBookings, with the Team link type.
            Dim result = GetBookings(Function(x) x.LinkTyp = HumanResourcesEnums.BuchungLinkTypen.Team AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = teamId AndAlso Not x.Storniert)
            HandleLocalChanges(result, Function(x) x.BookingUID, Function(x) x.LinkType = HumanResourcesEnums.BuchungLinkTypen.Team AndAlso x.LinkUID IsNot Nothing AndAlso x.LinkUID.Value = teamId AndAlso Not x.IsDeleted)
            Return result
        End Function

        ''' <summary>
        ''' Instance entry point for reads: it owns the context's lifetime, while the Shared
        ''' overload below does the mapping.
        ''' </summary>
        Private Function GetBookings(query As Expressions.Expression(Of Func(Of Buchungen, Boolean))) As List(Of Booking)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' The connection is opened explicitly so that the main query and up to five
                ' lookups in SetLinkInfo share one open connection until the context is disposed.
                context.Database.Connection.Open()
                Return BookingsRepository.GetBookings(context, query)
            End Using
        End Function

        ''' <summary>
        ''' The bookings that match the query, with the names of what they link to. The caller owns
        ''' the context.
        ''' </summary>
        Public Shared Function GetBookings(context As Entities, query As Expressions.Expression(Of Func(Of Buchungen, Boolean))) As List(Of Booking)
            ' The Select runs in SQL and fetches only the listed columns. ToList executes it while
            ' the context is still open. Results are plain Booking objects, so the context does
            ' not track them; saving has to reload the entities.
            Dim bookings = context.BuchungenSet.Where(query).Select(Function(x) New Booking With {
                .Expenses = x.Abgang,
                .SettlementId = x.AbrechnungUID,
                .Amount = x.Anzahl,
                .BonDay = x.BelegDatum,
                .EmploymentUID = x.BeschäftigungUID,
                .Day = x.Buchungsdatum,
                .BookingText = x.Buchungstext,
                .BookingType = x.Buchungstyp,
                .BookingUID = x.BuchungUID,
                .CreatorUID = x.ErstellerUID,
                .CreatedAt = x.ErstelltAm,
                .CreationProgramId = x.ErstelltProgId,
                .MoneyAccountUID = x.GeldKontoUID,
                .LorvatorAccountId = x.GLKontoUID,
                .Factor = x.Faktor,
                .AccountUID = x.KontoUID,
                .CostcenterUID = x.KostenstelleUID,
                .CustomerUID = x.KundeUID,
                .LinkType = x.LinkTyp,
                .LinkUID = x.LinkUID,
                .TaxAmount = x.MwSt,
                .TaxSet = x.MwStProzent,
                .ExpensesNetto = x.NettoAbgang,
                .IncomeNetto = x.NettoZugang,
                .Note = x.Notiz,
                .PartnerUID = x.PartnerUID,
                .PlannedExpenses = x.PlanAbgang,
                .PlannedAmount = x.PlanAnzahl,
                .PlannedFactor = x.PlanFaktor,
                .PlannedIncome = x.PlanZugang,
                .VisibilityLevel = x.Sichtbarkeitslevel,
                .StateUID = x.StatusUID,
                .IsDeleted = x.Storniert,
                .BookingNumber = x.Tagesposition,
                .Income = x.Zugang,
                .ProjectUID = x.KundenprojektUID}).ToList()
            ' Must run before the context is disposed, because it issues further queries on the
            ' same context.
            SetLinkInfo(context, bookings)
            Return bookings
        End Function

        ''' <summary>
        ''' Collects the distinct ids of each kind in one pass and then runs one lookup per kind,
        ''' instead of one query per booking. For example, with three bookings where two reference
        ''' partner P1 and one references P2, partnerIds holds {P1, P2}, partnerBookings holds all
        ''' three, and SetPartners issues a single query.
        ''' </summary>
        Private Shared Sub SetLinkInfo(context As Entities, bookings As List(Of Booking))
            Dim categoryIds As New HashSet(Of Guid)
            Dim groupIds As New HashSet(Of Guid)
            Dim accountGroupIds As New HashSet(Of Guid)
            Dim partnerIds As New HashSet(Of Guid)
            Dim projectIds As New HashSet(Of Guid)
            Dim categoryBookings As New List(Of Booking)
            Dim groupBookings As New List(Of Booking)
            Dim accountGroupBookings As New List(Of Booking)
            Dim partnerBookings As New List(Of Booking)
            Dim projectBookings As New List(Of Booking)
            ' A booking goes into a kind's list only when its id for that kind is set, so every
            ' booking passed to a Set method has a non-null id for that kind.
            For i = 0 To bookings.Count - 1
                Dim book = bookings(i)
                If book.AccountCategoryUID IsNot Nothing Then
                    categoryIds.Add(book.AccountCategoryUID.Value)
                    categoryBookings.Add(book)
                End If
                If book.DayReportGroupUID IsNot Nothing Then
                    groupIds.Add(book.DayReportGroupUID.Value)
                    groupBookings.Add(book)
                End If
                If book.AccountGroupUID IsNot Nothing Then
                    accountGroupIds.Add(book.AccountGroupUID.Value)
                    accountGroupBookings.Add(book)
                End If
                If book.PartnerUID IsNot Nothing Then
                    partnerIds.Add(book.PartnerUID.Value)
                    partnerBookings.Add(book)
                End If
                If book.ProjectUID IsNot Nothing Then
                    projectIds.Add(book.ProjectUID.Value)
                    projectBookings.Add(book)
                End If
            Next
            ' Each lookup returns immediately when it has nothing to resolve, so a result without
            ' links costs no extra queries.
            SetCategories(context, categoryIds, categoryBookings)
            SetDayReportGroups(context, groupIds, groupBookings)
            SetAccountGroups(context, accountGroupIds, accountGroupBookings)
            SetPartners(context, partnerIds, partnerBookings)
            SetProjects(context, projectIds, projectBookings)
        End Sub

        Private Shared Sub SetCategories(context As Entities, categoryIds As IEnumerable(Of Guid), bookings As List(Of Booking))
            ' Skips the round trip entirely when no booking has a category.
            If categoryIds.Count = 0 Then Exit Sub

            Dim catInfos = context.KategorienSet.
                Where(Function(cat) categoryIds.Contains(cat.KategorieUID)).
                Select(Function(cat) New With {
                    cat.Bezeichnung,
                    cat.Farbe,
                    cat.KategorieUID,
                    cat.SortId
                })

            ' ToDictionary executes the query. Only the four selected columns are read.
            Dim catDic = catInfos.ToDictionary(Function(ci) ci.KategorieUID,
                                               Function(ci) ci)

            For i = 0 To bookings.Count - 1
                With bookings(i)
                    ' .Value cannot be Nothing here; see SetLinkInfo. If a booking references a
                    ' category id with no matching row, the dictionary indexer throws
                    ' KeyNotFoundException, so every referenced id must exist in KategorienSet.
                    Dim info = catDic(.AccountCategoryUID.Value)
                    .AccountCategoryColor = info.Farbe
                    .AccountCategoryName = info.Bezeichnung
                    .AccountCategorySortId = info.SortId
                End With
            Next
        End Sub

        ''' <summary>
        ''' Reads GruppenSet in the same way as SetAccountGroups. The two differ only in which
        ''' booking id they resolve and which properties they fill.
        ''' </summary>
        Private Shared Sub SetDayReportGroups(context As Entities, groupIds As IEnumerable(Of Guid), bookings As List(Of Booking))
            If groupIds.Count = 0 Then Exit Sub

            Dim groupInfos = context.GruppenSet.
                Where(Function(grp) groupIds.Contains(grp.GruppeUID)).
                Select(Function(grp) New With {
                    grp.Bezeichnung,
                    grp.Farbe,
                    grp.GruppeUID,
                    grp.SortId
                })

            Dim groupDic = groupInfos.ToDictionary(Function(ci) ci.GruppeUID,
                                                   Function(ci) ci)

            For i = 0 To bookings.Count - 1
                With bookings(i)
                    ' As with categories, a group id without a matching row makes the indexer
                    ' throw.
                    Dim info = groupDic(.DayReportGroupUID.Value)
                    .DayReportGroupColor = info.Farbe
                    .DayReportGroupName = info.Bezeichnung
                    .DayReportGroupSortId = info.SortId
                End With
            Next
        End Sub

        ''' <summary>
        ''' Resolves AccountGroupUID against the same GruppenSet table that SetDayReportGroups uses.
        ''' </summary>
        Private Shared Sub SetAccountGroups(context As Entities, groupIds As IEnumerable(Of Guid), bookings As List(Of Booking))
            If groupIds.Count = 0 Then Exit Sub

            Dim groupInfos = context.GruppenSet.
                Where(Function(grp) groupIds.Contains(grp.GruppeUID)).
                Select(Function(grp) New With {
                    grp.Bezeichnung,
                    grp.Farbe,
                    grp.GruppeUID,
                    grp.SortId
                })

            Dim groupDic = groupInfos.ToDictionary(Function(ci) ci.GruppeUID,
                                                   Function(ci) ci)

            For i = 0 To bookings.Count - 1
                With bookings(i)
                    Dim info = groupDic(.AccountGroupUID.Value)
                    .AccountGroupColor = info.Farbe
                    .AccountGroupName = info.Bezeichnung
                    .AccountGroupSortId = info.SortId
                End With
            Next
        End Sub

        Private Shared Sub SetPartners(context As Entities, partnerIds As IEnumerable(Of Guid), bookings As List(Of Booking))
            ' Tests the booking list instead of the id set; the result is the same, because
            ' SetLinkInfo fills both together.
            If bookings.Count = 0 Then Exit Sub

            ' Partner ids are resolved against KundenSet by KundeUID, and only the Bezeichnung
            ' column is kept as the value.
            Dim partnerDic = (From cust In context.KundenSet
                              Where partnerIds.Contains(cust.KundeUID)
                              Select cust.KundeUID,
                                  cust.Bezeichnung).ToDictionary(Function(x) x.KundeUID,
                                                                 Function(x) x.Bezeichnung)

            For i = 0 To bookings.Count - 1
                ' A partner id with no row in KundenSet makes the indexer throw
                ' KeyNotFoundException.
                bookings(i).PartnerName = partnerDic(bookings(i).PartnerUID.Value)
            Next
        End Sub

        Private Shared Sub SetProjects(context As Entities, projectIds As IEnumerable(Of Guid), bookings As List(Of Booking))
            If bookings.Count = 0 Then Exit Sub

            ' The dictionary value is the whole anonymous object; only its Bezeichnung is read
            ' below.
            Dim projectDic = (From project In context.KundenprojekteSet
                              Where projectIds.Contains(project.KundenprojektUID)
                              Select project.KundenprojektUID,
                                  project.Bezeichnung).ToDictionary(Function(s) s.KundenprojektUID,
                                                                    Function(s) s)

            For i = 0 To bookings.Count - 1
                bookings(i).ProjectName = projectDic(bookings(i).ProjectUID.Value).Bezeichnung
            Next
        End Sub

        Public Overrides Sub ClearChanges() Implements IBookingsRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        Public Overrides Sub SaveChanges() Implements IBookingsRepository.SaveChanges
            ' With nothing pending, it returns without opening a context or a connection.
            If _changed.Count = 0 AndAlso _deleted.Count = 0 AndAlso _added.Count = 0 Then Exit Sub
            Using context = _contextFactory.Invoke
                context.Database.Connection.Open()
                ' Stages updates, cancellations and inserts on the context before the single
                ' commit.
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after context.SaveChanges succeeds. If the commit throws, the pending
                ' collections keep their entries, and a later SaveChanges can try again.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Overload for a caller that owns the context: it only stages changes and neither commits
        ''' nor clears the pending collections. Each step runs only when its collection is
        ''' non-empty; for example, with no changed, no deleted and two added bookings, only
        ''' SaveNewBookings runs.
        ''' </summary>
        Public Overrides Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChangedBookings(context)
            If _deleted.Count > 0 Then SaveDeletedBookings(context)
            If _added.Count > 0 Then SaveNewBookings(context)
        End Sub

        Private Sub SaveChangedBookings(context As Entities)
            ' This query is deferred over _changed. Inside the Where below, Contains becomes an IN
            ' condition when the query runs.
            Dim changedIds = _changed.Select(Function(x) x.BookingUID)
            ' Loads tracked entities, so the assignments below become UPDATE statements on
            ' context.SaveChanges.
            Dim bookingsDic = context.BuchungenSet.
                Where(Function(x) changedIds.Contains(x.BuchungUID)).
                ToDictionary(Function(x) x.BuchungUID, Function(x) x)
            Dim dbBooking As Buchungen = Nothing
            For Each changed In _changed
                ' A changed booking whose id has no row in the database is skipped without error.
                If bookingsDic.TryGetValue(changed.BookingUID, dbBooking) Then
                    ' Copies every mapped field except ErstellerUID, ErstelltAm and
                    ' ErstelltProgId, so the stored creation data stays as it is.
                    With dbBooking
                        .Abgang = changed.Expenses
                        .AbrechnungUID = changed.SettlementId
                        .Anzahl = changed.Amount
                        .BelegDatum = changed.BonDay
                        .BeschäftigungUID = changed.EmploymentUID
                        .Buchungsdatum = changed.Day
                        .Buchungstext = changed.BookingText
                        .Buchungstyp = changed.BookingType
                        .GLKontoUID = changed.LorvatorAccountId
                        .BuchungUID = changed.BookingUID
                        .Faktor = changed.Factor
                        .GeldKontoUID = changed.MoneyAccountUID
                        .KontoUID = changed.AccountUID
                        .KostenstelleUID = changed.CostcenterUID
                        .KundeUID = changed.CustomerUID
                        .LinkTyp = changed.LinkType
                        .LinkUID = changed.LinkUID
                        .MwSt = changed.TaxAmount
                        .MwStProzent = changed.TaxSet
                        .NettoAbgang = changed.ExpensesNetto
                        .NettoZugang = changed.IncomeNetto
                        .Notiz = changed.Note
                        .PartnerUID = changed.PartnerUID
                        .PlanAbgang = changed.PlannedExpenses
                        .PlanAnzahl = changed.PlannedAmount
                        .PlanFaktor = changed.PlannedFactor
                        .PlanZugang = changed.PlannedIncome
                        .Sichtbarkeitslevel = changed.VisibilityLevel
                        .StatusUID = changed.StateUID
                        .Storniert = changed.IsDeleted
                        .Tagesposition = changed.BookingNumber
                        .Zugang = changed.Income
                        .KundenprojektUID = changed.ProjectUID
                        ' Called after all fields are assigned, as in SaveNewBookings.
                        .UpdateDigits()
                    End With
                End If
            Next
        End Sub

        ''' <summary>
        ''' Cancels rows instead of removing them: Storniert is set to True. The list queries
        ''' exclude such rows, while GetBooking can still return them.
        ''' </summary>
        Private Sub SaveDeletedBookings(context As Entities)
            Dim deletedIds = _deleted.Select(Function(x) x.BookingUID)
            Dim deletedQuery = From x In context.BuchungenSet
                               Where deletedIds.Contains(x.BuchungUID)
            ' ToList materializes the rows before they are modified; the change is written on the
            ' caller's commit.
            For Each dbBooking In deletedQuery.ToList()
                dbBooking.Storniert = True
            Next
        End Sub

        Private Sub SaveNewBookings(context As Entities)
            ' Unlike an update, this maps the creation fields too. IsDeleted is copied into
            ' Storniert, so a booking added already marked deleted is stored as cancelled.
            Dim content = (From c In _added
                           Select New Buchungen With {
                               .Abgang = c.Expenses,
                               .AbrechnungUID = c.SettlementId,
                               .Anzahl = c.Amount,
                               .BelegDatum = c.BonDay,
                               .BeschäftigungUID = c.EmploymentUID,
                               .Buchungsdatum = c.Day,
                               .Buchungstext = c.BookingText,
                               .Buchungstyp = c.BookingType,
                               .BuchungUID = c.BookingUID,
                               .ErstellerUID = c.CreatorUID,
                               .ErstelltAm = c.CreatedAt,
                               .ErstelltProgId = c.CreationProgramId,
                               .GeldKontoUID = c.MoneyAccountUID,
                               .GLKontoUID = c.LorvatorAccountId,
                               .Faktor = c.Factor,
                               .KontoUID = c.AccountUID,
                               .KostenstelleUID = c.CostcenterUID,
                               .KundeUID = c.CustomerUID,
                               .LinkTyp = c.LinkType,
                               .LinkUID = c.LinkUID,
                               .MwSt = c.TaxAmount,
                               .MwStProzent = c.TaxSet,
                               .NettoAbgang = c.ExpensesNetto,
                               .NettoZugang = c.IncomeNetto,
                               .Notiz = c.Note,
                               .PartnerUID = c.PartnerUID,
                               .PlanAbgang = c.PlannedExpenses,
                               .PlanAnzahl = c.PlannedAmount,
                               .PlanFaktor = c.PlannedFactor,
                               .PlanZugang = c.PlannedIncome,
                               .Sichtbarkeitslevel = c.VisibilityLevel,
                               .StatusUID = c.StateUID,
                               .Storniert = c.IsDeleted,
                               .Tagesposition = c.BookingNumber,
                               .Zugang = c.Income,
                               .KundenprojektUID = c.ProjectUID
                           }).ToList()
            For Each cont In content
                cont.UpdateDigits()
            Next
            ' AddRange only stages the rows; they are inserted when the owning context's
            ' SaveChanges runs.
            context.BuchungenSet.AddRange(content)
        End Sub

    End Class

End Namespace
