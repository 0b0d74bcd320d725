' Keeps in memory the settlement model results that are waiting to be inserted, edited or deleted,
' and merges them with what the database holds. Reads go through GetResults. It loads the stored
' results of one batch with a context from the factory and leaves out every ID queued as changed
' or deleted. It then attaches each result's source rows of seven kinds and appends the pending
' new and changed objects of that batch. SaveChanges stages the pending work on a context the
' caller provides: edited rows and their sources are synchronised, deleted IDs are removed and new
' results are inserted with their sources. The three pending sets are shared by reads and writes
' and stay filled until ClearChanges empties them.
Imports System.Data.Entity

Imports DataModels = Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements
    Partial Public Class ModelResultsRepository
        Implements IModelResultsRepository

        ''' <summary>
        ''' Called anew for every database read, and that context is disposed at the end of
        ''' GetDbResults; writes use the context passed to SaveChanges instead.
        ''' </summary>
        Private _contextFactory As Func(Of DataModels.Entities)
        ''' <summary>
        ''' Stored results whose edits SaveChangedResults must write; MarkAsChanged does not add a
        ''' result that is already in _newResults.
        ''' </summary>
        Private _changedResults As New HashSet(Of ModelResult)
        ''' <summary>
        ''' IDs rather than objects of stored results to remove; GetDbResults also uses them to keep
        ''' those rows out of what it returns.
        ''' </summary>
        Private _deletedResults As New HashSet(Of Guid)
        ''' <summary>
        ''' Results that exist only in memory until SaveNewResults inserts them; membership follows
        ''' the set's equality for ModelResult.
        ''' </summary>
        Private _newResults As New HashSet(Of ModelResult)

        ''' <summary>
        ''' The factory is required because GetDbResults has no other way to reach the database.
        ''' </summary>
        Public Sub New(ByVal contextFactory As Func(Of DataModels.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Queues a result for insertion; Nothing is ignored and a result already queued is not
        ''' added twice, so repeated calls leave one entry.
        ''' </summary>
        Public Sub Add(result As ModelResult) Implements IModelResultsRepository.Add

            If result Is Nothing OrElse _newResults.Contains(result) Then Exit Sub

            _newResults.Add(result)

        End Sub

        ''' <summary>
        ''' Passes each item to Add, so nulls and duplicates inside the sequence are dropped the
        ''' same way; a Nothing sequence does nothing.
        ''' </summary>
        Public Sub AddRange(models As IEnumerable(Of ModelResult)) Implements IModelResultsRepository.AddRange

            If models Is Nothing Then Exit Sub

            For Each result In models
                Add(result)
            Next

        End Sub

        ''' <summary>
        ''' Undoes a pending insert if the result was only added in memory, otherwise queues its
        ''' ResultId for removal from the database; in both cases its pending edits are dropped, so
        ''' SaveChangedResults does not write a row that is being deleted.
        ''' </summary>
        Public Sub Delete(result As ModelResult) Implements IModelResultsRepository.Delete

            If result Is Nothing Then Exit Sub

            'Falls Ergebnis neu angelegt, dann einfach wieder entfernen
            If _newResults.Contains(result) Then
                _newResults.Remove(result)

                'ansonsten in Liste für Löschen aufnehmen
            Else

                If Not _deletedResults.Contains(result.ResultId) Then _deletedResults.Add(result.ResultId)

            End If

            'Ggf. wieder aus Bearbeitungsliste entfernen.
            _changedResults.Remove(result)

        End Sub

        ''' <summary>
        ''' Flags a stored result whose edits must be written later. New results are skipped because
        ''' SaveNewResults inserts them with their current values anyway, and a result is listed
        ''' once however often it is marked.
        ''' </summary>
        Public Sub MarkAsChanged(result As ModelResult) Implements IModelResultsRepository.MarkAsChanged

            'Wenn en Ergebnis geändert wurde, dann zur Liste für Änderungen hinzufügen.
            If result Is Nothing OrElse _changedResults.Contains(result) OrElse _newResults.Contains(result) Then Exit Sub

            _changedResults.Add(result)

        End Sub

        ''' <summary>
        ''' Combines stored and pending results of one batch. Example: stored rows A, B and C are in
        ''' the batch, C is marked as changed and B is deleted. The database part returns only A,
        ''' because B and C are excluded by ID. The in-memory C and any new results of the batch are
        ''' then appended, giving A, C and the new ones.
        ''' </summary>
        Public Function GetResults(ByVal batchId As Guid) As IEnumerable(Of ModelResult) Implements IModelResultsRepository.GetResults

            ' The filter runs on in-memory objects, so pending results of other batches are left
            ' out; the query is deferred and is only read when AddRange consumes it.
            Dim _new = _changedResults.Union(_newResults).Where(Function(x) x.BatchId = batchId)

            Dim _db = GetDbResults(batchId)
            ' Pending results come after the database rows, so the returned list is not ordered by
            ' any column.
            _db.AddRange(_new)

            Return _db

        End Function

        ''' <summary>
        ''' Loads the stored results of one batch with their model details joined in, minus every ID
        ''' pending as changed or deleted, and fills their source lists through SetSources while the
        ''' same context is still open.
        ''' </summary>
        Private Function GetDbResults(ByVal batchId As Guid) As List(Of ModelResult)

            Using context As DataModels.Entities = _contextFactory()

                context.SetAsReadOnly()
                ' Opening the connection explicitly keeps it open for the lifetime of the context,
                ' so the query here and the seven source queries in SetSources share one
                ' connection instead of opening one per query.
                context.Database.Connection.Open()

                ' Deferred union of changed and deleted IDs; it is read only when the filtered
                ' query below executes.
                Dim excludedResultIds = _changedResults.Select(Function(x) x.ResultId).Union(_deletedResults)

                ' Inner join, so a result whose ModellUID has no matching model row is not
                ' returned at all; a null AbhängigkeitenPrio becomes 0.
                Dim sourceQuery = From result In context.AbrechnungenSet
                                  Join model In context.FST_AbrechnungsmodelleSet
                                      On result.ModellUID Equals model.AbrechnungsmodellUID
                                  Select New ModelResult With {
                                    .BatchId = result.LaufUID,
                                    .CalculatedAt = result.ErstelltAm,
                                    .CostcenterId = result.Kostenstellennummer,
                                    .CostUnitId = result.Kostenträgernummer,
                                    .EmploymentId = result.BeschäftigungUID,
                                    .Factor = result.Faktor,
                                    .FactoredValue = result.FaktorisierterWert,
                                    .ModelColor = model.Farbe,
                                    .ModelDependencyPriority = If(model.AbhängigkeitenPrio, 0),
                                    .ModelId = result.ModellUID,
                                    .ModelName = model.Bezeichnung,
                                    .ModelSortId = model.SortId,
                                    .ModelShortName = model.Kürzel,
                                    .ModelSourceType = model.QuellTyp,
                                    .ModelSummaryType = model.WerteTyp,
                                    .ModelWageTypeKey = model.LohnartenSchlüssel,
                                    .ModelWageTypeName = model.LohnartenBezeichnung,
                                    .ResultId = result.AbrechnungUID,
                                    .Value = result.Wert
                                  }

                ' The batch filter and the exclusion are composed on top of the projection, and
                ' the whole query runs once, in ToList.
                Dim filteredResults = From x In sourceQuery
                                      Where x.BatchId = batchId AndAlso Not excludedResultIds.Contains(x.ResultId)

                ' SetSources must run before the Using block ends, because it queries through the
                ' same context.
                Return SetSources(context, filteredResults.ToList())

            End Using

        End Function

        ''' <summary>
        ''' Fills the seven source lists of each loaded result and returns the same list instance.
        ''' The ID list feeds the source queries, and the dictionary lets each source row find its
        ''' owning result by AbrechnungUID.
        ''' </summary>
        Private Function SetSources(context As DataModels.Entities, ByVal results As List(Of ModelResult)) As List(Of ModelResult)

            ' An empty list skips all seven source queries.
            If results.Count = 0 Then Return results

            ' Passed to every source query as the set of owning results to load sources for.
            Dim resultIds As New List(Of Guid)
            Dim resultsGrouped As New Dictionary(Of Guid, ModelResult)

            For results_i As Integer = 0 To results.Count - 1
                Dim result = results(results_i)

                resultIds.Add(result.ResultId)
                ' Dictionary.Add throws ArgumentException if a ResultId appears twice in the list.
                resultsGrouped.Add(result.ResultId, result)

            Next

            ' Each call appends rows to the lists of the results they belong to; the lookups by
            ' AbrechnungUID always find an owner, because every source query filters on these same
            ' resultIds.
            SetTimeResults(context, resultIds, resultsGrouped)
            SetAbsenceResults(context, resultIds, resultsGrouped)
            SetBookingResults(context, resultIds, resultsGrouped)
            SetCompensationResults(context, resultIds, resultsGrouped)
            SetPerformanceResults(context, resultIds, resultsGrouped)
            SetSettlementSourceResults(context, resultIds, resultsGrouped)
            SetWageElementsResults(context, resultIds, resultsGrouped)

            Return results

        End Function

        ''' <summary>
        ''' The sources of one kind (QuellenTyp) of the given results, each with its value, in
        ''' the order the database returns them.
        ''' </summary>
        Private Shared Function GetSources(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), type As AbrechnungsmodellDatenquellen) As IQueryable(Of DataModels.Abrechnungsquellen)
            ' The enum is converted to its Integer value once, and the query compares QuellenTyp
            ' with that number.
            Dim sourceType = CInt(type)
            ' Returns an unexecuted query; callers join further tables onto it and run it with
            ' ToList.
            Return context.AbrechnungsquellenSet.Where(Function(source) resultIds.Contains(source.AbrechnungUID) AndAlso source.QuellenTyp = sourceType)
        End Function

        ''' <summary>
        ''' Attaches worktime sources, sorted by booking date and then by recorded start, so each
        ''' UsedWorktimes list keeps that order.
        ''' </summary>
        Private Sub SetTimeResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))
            ' The rows are loaded first: their times are nullable and get the stamped start here.
            Dim rows = (From source In GetSources(context, resultIds, AbrechnungsmodellDatenquellen.Arbeitszeit)
                        Join time In context.ADR_ZeitenSet On source.QuellUID Equals time.ZeitUID
                        Order By time.Buchungsdatum, time.ErfasstVon
                        Select source.AbrechnungUID, source.Wert, time).ToList()
            For Each row In rows
                ' Rounded times take precedence over recorded ones. Example: if GerundetVon is
                ' empty and ErfasstVon is 07:58, and GerundetBis and ErfasstBis are both empty,
                ' the entry gets start 07:58 and end 07:58. That is a zero-length span rather than
                ' a missing end.
                resultsGrouped(row.AbrechnungUID).UsedWorktimes.Add(New WorktimeResult With {
                    .TimeId = row.time.ZeitUID,
                    .Day = row.time.Buchungsdatum,
                    .TimeBreak = row.time.Pausendauer,
                    .TimeStart = If(row.time.GerundetVon, row.time.ErfasstVon),
                    .TimeEnd = If(row.time.GerundetBis, If(row.time.ErfasstBis, row.time.ErfasstVon)),
                    .TimeHours = row.time.GerundetStd,
                    .Value = row.Wert})
            Next
        End Sub

        ''' <summary>
        ''' Attaches absence sources ordered by start date; each absence is represented by a single
        ''' day, its StartDatum.
        ''' </summary>
        Private Sub SetAbsenceResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))
            Dim absenceResults = (From source In GetSources(context, resultIds, AbrechnungsmodellDatenquellen.Fehlzeit)
                                  Join absence In context.ADR_FehlzeitenSet On source.QuellUID Equals absence.FehlzeitUID
                                  Order By absence.StartDatum
                                  Select source.AbrechnungUID, result = New AbsenceResult With {
                                      .AbsenceId = absence.FehlzeitUID,
                                      .AbsenceDay = absence.StartDatum,
                                      .Value = source.Wert}).ToList()
            For Each absence In absenceResults
                resultsGrouped(absence.AbrechnungUID).UsedAbsences.Add(absence.result)
            Next
        End Sub

        ''' <summary>
        ''' Attaches performance sources. The extra joins supply the booking day of the related time
        ''' entry and the colour and name of the performance type, so a performance whose time or
        ''' type row is missing is dropped by the inner joins.
        ''' </summary>
        Private Sub SetPerformanceResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))
            Dim performanceResults = (From source In GetSources(context, resultIds, AbrechnungsmodellDatenquellen.Leistungslohn)
                                      Join performance In context.ADR_Zeiten_LeistungenSet On source.QuellUID Equals performance.LeistungUID
                                      Join time In context.ADR_ZeitenSet On performance.ZeitUID Equals time.ZeitUID
                                      Join type In context.TypenSet On performance.LeistungstypUID Equals type.TypUID
                                      Order By time.Buchungsdatum
                                      Select source.AbrechnungUID, result = New PerformanceResult With {
                                          .PerformanceId = performance.LeistungUID,
                                          .TimeId = performance.ZeitUID,
                                          .Day = time.Buchungsdatum,
                                          .Performance = performance.Anzahl,
                                          .TypeColor = type.Farbe,
                                          .TypeName = type.Bezeichnung,
                                          .Value = source.Wert}).ToList()
            For Each performance In performanceResults
                resultsGrouped(performance.AbrechnungUID).UsedPerformances.Add(performance.result)
            Next
        End Sub

        ''' <summary>
        ''' Attaches results that serve as sources of other results: QuellUID points back into
        ''' AbrechnungenSet, so the join refers to the results table itself. There is no Order By,
        ''' so the order is whatever the database returns.
        ''' </summary>
        Private Sub SetSettlementSourceResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))
            Dim settlementResults = (From source In GetSources(context, resultIds, AbrechnungsmodellDatenquellen.Nachtrag)
                                     Join settlement In context.AbrechnungenSet On source.QuellUID Equals settlement.AbrechnungUID
                                     Select source.AbrechnungUID, result = New SettlementSourceResult With {
                                         .SettlementId = settlement.AbrechnungUID,
                                         .SourceModelId = settlement.ModellUID,
                                         .FactoredValue = settlement.FaktorisierterWert,
                                         .Value = source.Wert}).ToList()
            For Each settlement In settlementResults
                resultsGrouped(settlement.AbrechnungUID).UsedSettlementSources.Add(settlement.result)
            Next
        End Sub

        ''' <summary>
        ''' Attaches wage element assignments, resolved through the assignment row to the element
        ''' and sorted by the element's SortId.
        ''' </summary>
        Private Sub SetWageElementsResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))
            Dim wageElementResults = (From source In GetSources(context, resultIds, AbrechnungsmodellDatenquellen.Lohnartenzuweisungen)
                                      Join assignment In context.ADR_LohnbestandteileSet On source.QuellUID Equals assignment.LohnbestandteilUID
                                      Join element In context.LohnbestandteileSet On assignment.BestandteilUID Equals element.LohnbestandteilUID
                                      Order By element.SortId
                                      Select source.AbrechnungUID, result = New WageElementResult With {
                                          .AssignmentId = assignment.LohnbestandteilUID,
                                          .WageElementId = element.LohnbestandteilUID,
                                          .WageElementColor = element.Farbe,
                                          .WageElementName = element.Bezeichnung,
                                          .WageElementSortId = element.SortId,
                                          .Value = source.Wert}).ToList()
            For Each wageElement In wageElementResults
                resultsGrouped(wageElement.AbrechnungUID).UsedWageElements.Add(wageElement.result)
            Next
        End Sub

        ''' <summary>
        ''' Attaches booking sources ordered by booking date and then document number; this reader
        ''' builds its type filter inline rather than through GetSources.
        ''' </summary>
        Private Sub SetBookingResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))

            Dim bookingResults = (From source In context.AbrechnungsquellenSet
                                  Join booking In context.BuchungenSet
                                      On source.QuellUID Equals booking.BuchungUID
                                  Where resultIds.Contains(source.AbrechnungUID) AndAlso source.QuellenTyp = AbrechnungsmodellDatenquellen.Buchungen
                                  Order By booking.Buchungsdatum, booking.BelegNr
                                  Select source.AbrechnungUID, result = New BookingResult With {
                                      .BookingId = booking.BuchungUID,
                                      .Day = booking.Buchungsdatum,
                                      .Expenses = booking.Abgang,
                                      .Income = booking.Zugang,
                                      .Value = source.Wert
                                  }).ToList()

            For bookingResults_i As Integer = 0 To bookingResults.Count - 1
                resultsGrouped(bookingResults(bookingResults_i).AbrechnungUID).UsedBookings.Add(bookingResults(bookingResults_i).result)
            Next

        End Sub

        ''' <summary>
        ''' Attaches compensation sources; the query has no Order By, so the order is whatever the
        ''' database returns.
        ''' </summary>
        Private Sub SetCompensationResults(context As DataModels.Entities, resultIds As IEnumerable(Of Guid), resultsGrouped As Dictionary(Of Guid, ModelResult))

            Dim compensationResults = (From source In context.AbrechnungsquellenSet
                                       Join compensation In context.ADR_ZeitkontoAusgleicheSet
                                       On source.QuellUID Equals compensation.AusgleichUID
                                       Where resultIds.Contains(source.AbrechnungUID) AndAlso source.QuellenTyp = AbrechnungsmodellDatenquellen.Ausgleiche
                                       Select source.AbrechnungUID, result = New CompensationResult With {
                                           .CompensationId = compensation.AusgleichUID,
                                           .CompensationValue = compensation.Stunden,
                                           .Day = compensation.Datum,
                                           .Value = source.Wert
                                       }).ToList()

            For compensationResults_i As Integer = 0 To compensationResults.Count - 1
                resultsGrouped(compensationResults(compensationResults_i).AbrechnungUID).UsedCompensations.Add(compensationResults(compensationResults_i).result)
            Next

        End Sub

        ''' <summary>
        ''' Forgets every pending insert, edit and deletion without touching the database;
        ''' GetResults then returns only stored rows again.
        ''' </summary>
        Public Sub ClearChanges() Implements IModelResultsRepository.ClearChanges

            _changedResults.Clear()
            _deletedResults.Clear()
            _newResults.Clear()

        End Sub

        ''' <summary>
        ''' Stages pending work on the given context in the order edits, deletions, inserts. Nothing
        ''' is committed here and the pending sets are not cleared; the context's own save writes
        ''' the staged rows.
        ''' </summary>
        Public Sub SaveChanges(context As DataModels.Entities)

            If _changedResults.Count > 0 Then SaveChangedResults(context)
            If _deletedResults.Count > 0 Then SaveDeletedResults(context)
            If _newResults.Count > 0 Then SaveNewResults(context)

        End Sub

        ''' <summary>
        ''' Brings the stored rows of edited results in line with the objects. Each result row gets
        ''' its values copied over. Its source rows are matched by type and source ID through the
        ''' cache and then updated or created. Loaded source rows that end up unmarked are removed.
        ''' </summary>
        Private Sub SaveChangedResults(context As DataModels.Entities)

            'Ergebnisdaten zu diesen Ergebnissen laden
            Dim changedResultsIds = _changedResults.Select(Function(x) x.ResultId)
            ' A result whose row no longer exists is absent from this dictionary and is skipped in
            ' the loop below.
            Dim resultsDb As Dictionary(Of Guid, DataModels.Abrechnungen) =
                context.AbrechnungenSet.Where(Function(x) changedResultsIds.Contains(x.AbrechnungUID)).ToDictionary(Function(x) x.AbrechnungUID, Function(x) x)

            ' Also kept as a flat list, because the cleanup step after the loop scans every loaded
            ' source row regardless of its result.
            Dim sourcesDbList As List(Of DataModels.Abrechnungsquellen) =
                context.AbrechnungsquellenSet.Where(Function(x) changedResultsIds.Contains(x.AbrechnungUID)).ToList()

            ' Groups source rows per result ID; a result with no stored sources has no entry here.
            Dim sourcesDb As Dictionary(Of Guid, List(Of DataModels.Abrechnungsquellen)) =
                sourcesDbList.GroupBy(Function(x) x.AbrechnungUID, Function(a) a).ToDictionary(Function(x) x.Key, Function(x) x.ToList())

            Dim resultDb As DataModels.Abrechnungen = Nothing
            Dim sourcesDbResult As List(Of DataModels.Abrechnungsquellen) = Nothing
            Dim sourcesDbNew As New List(Of DataModels.Abrechnungsquellen)
            ' One cache serves all changed results, so sources created and IDs marked for earlier
            ' results remain in it while later ones are processed.
            Dim cache As New ModelResultsCache

            'Vorhandene Ergebnisse nacheinander abarbeiten
            For Each result In _changedResults

                'Ergebnisdaten holen
                If Not resultsDb.TryGetValue(result.ResultId, resultDb) Then Continue For

                ' Copies only the value fields; AbrechnungUID and ModellUID are left as stored.
                UpdateResult(result, resultDb)

                'Quellendaten holen
                If Not sourcesDb.TryGetValue(result.ResultId, sourcesDbResult) Then
                    ' A result without stored source rows is given the empty list sourcesDbNew in
                    ' their place.
                    sourcesDbResult = sourcesDbNew
                End If

                UpdateSources(context, cache, sourcesDbResult, result)

            Next

            'Ggf. übrig gebliebene Quellen löschen
            Dim sourcesCleanupList As IEnumerable(Of DataModels.Abrechnungsquellen) =
                sourcesDbList.Where(Function(x) Not cache.HasBeenUsedInUpdate(CType(x.QuellenTyp, AbrechnungsmodellDatenquellen), x.QuellUID))

            ' Removes each loaded source row for which HasBeenUsedInUpdate returns False. Example:
            ' a worktime dropped from UsedWorktimes is not marked by UpdateTypeSource, so its
            ' stored Arbeitszeit row is deleted here.
            context.AbrechnungsquellenSet.RemoveRange(sourcesCleanupList)

            'Neu angelegte Quellen hinzufügen
            context.AbrechnungsquellenSet.AddRange(cache.GetNewSources())

        End Sub

        ''' <summary>
        ''' Writes the object's values onto the tracked entity; the context picks up these edits
        ''' when it saves.
        ''' </summary>
        Private Sub UpdateResult(result As ModelResult, dbResult As DataModels.Abrechnungen)

            dbResult.BeschäftigungUID = result.EmploymentId
            dbResult.ErstelltAm = result.CalculatedAt
            dbResult.Faktor = result.Factor
            dbResult.FaktorisierterWert = result.FactoredValue
            dbResult.Kostenstellennummer = result.CostcenterId
            dbResult.Kostenträgernummer = result.CostUnitId
            dbResult.LaufUID = result.BatchId
            dbResult.Wert = result.Value

        End Sub

        ''' <summary>
        ''' Hands the result's stored source rows to the cache and then reconciles each of the seven
        ''' source lists under its own source type.
        ''' </summary>
        Private Sub UpdateSources(context As DataModels.Entities, cache As ModelResultsCache, dbSources As IList(Of DataModels.Abrechnungsquellen), result As ModelResult)

            ' Called before the per-type updates, which look rows up through the same cache.
            cache.FillCache(dbSources)

            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Arbeitszeit, result.UsedWorktimes, Function(x) x.TimeId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Fehlzeit, result.UsedAbsences, Function(x) x.AbsenceId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Buchung, result.UsedBookings, Function(x) x.BookingId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.ADRAusgleich, result.UsedCompensations, Function(x) x.CompensationId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Leistungslohn, result.UsedPerformances, Function(x) x.PerformanceId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Nachtrag, result.UsedSettlementSources, Function(x) x.SettlementId, Function(x) x.Value)
            UpdateTypeSource(context, cache, dbSources, result, AbrechnungsmodellDatenquellen.Lohnartenzuweisungen, result.UsedWageElements, Function(x) x.AssignmentId, Function(x) x.Value)

        End Sub

        ''' <summary>
        ''' Reconciles one kind of source list with the stored rows. The key selector yields the
        ''' source ID and the value selector its value; both are passed as lambdas so one method
        ''' serves all seven item types.
        ''' </summary>
        Private Sub UpdateTypeSource(Of TType)(context As DataModels.Entities,
                                  cache As ModelResultsCache,
                                  dbSources As IList(Of DataModels.Abrechnungsquellen),
                                  result As ModelResult,
                                  sourceType As AbrechnungsmodellDatenquellen,
                                  sources As IList(Of TType),
                                  getKey As Func(Of TType, Guid),
                                  getValue As Func(Of TType, Decimal)
                                  )

            Dim newSource As DataModels.Abrechnungsquellen = Nothing

            For sources_i As Integer = 0 To sources.Count - 1
                Dim source = sources(sources_i)
                Dim id = getKey.Invoke(source)

                'Als vorhandene Quelle markieren, um Änderungen hinzuzufügen bzw. unveränderte Quellen aus der DB nicht wieder zu löschen.
                cache.AddUsedId(sourceType, id)

                'Synchronisieren mit Cache
                newSource = cache.GetSource(sourceType, id)

                ' No row for this type and ID yet: a new source row with a fresh ZuweisungUID is
                ' handed to the cache, and SaveChangedResults reads it back through GetNewSources.
                ' Example: a booking added to UsedBookings with Value 12.5 becomes a new Buchung
                ' row with Wert 12.5.
                If newSource Is Nothing Then

                    cache.AddSource(New DataModels.Abrechnungsquellen() With {
                        .AbrechnungUID = result.ResultId,
                        .QuellenTyp = sourceType,
                        .QuellUID = id,
                        .Wert = getValue.Invoke(source),
                        .ZuweisungUID = Guid.NewGuid
                    })

                Else

                    'Änderungen übertragen
                    newSource.Wert = getValue.Invoke(source)

                End If

            Next

        End Sub

        ''' <summary>
        ''' Loads the rows first because removal through the context works on tracked entities; an
        ''' ID with no stored row is simply not found and nothing happens for it.
        ''' </summary>
        Private Sub SaveDeletedResults(context As DataModels.Entities)

            Dim resultDb As IList(Of DataModels.Abrechnungen) =
                context.AbrechnungenSet.Where(Function(x) _deletedResults.Contains(x.AbrechnungUID)).ToList()

            context.AbrechnungenSet.RemoveRange(resultDb)

        End Sub

        ''' <summary>
        ''' Builds a result entity and its source rows for each pending new result, then adds all of
        ''' them to the context in two batch calls.
        ''' </summary>
        Private Sub SaveNewResults(context As DataModels.Entities)

            Dim results As New List(Of DataModels.Abrechnungen)
            Dim resultSources As New List(Of DataModels.Abrechnungsquellen)
            Dim result As ModelResult
            Dim resultDb As DataModels.Abrechnungen

            For _newResults_i As Integer = 0 To _newResults.Count - 1
                ' Takes the pending results by position, one per pass of the loop.
                result = _newResults(_newResults_i)

                ' Unlike UpdateResult this also sets AbrechnungUID and ModellUID, because the row
                ' is created from scratch.
                resultDb = New DataModels.Abrechnungen With {
                    .AbrechnungUID = result.ResultId,
                    .BeschäftigungUID = result.EmploymentId,
                    .ErstelltAm = result.CalculatedAt,
                    .Faktor = result.Factor,
                    .FaktorisierterWert = result.FactoredValue,
                    .Kostenstellennummer = result.CostcenterId,
                    .Kostenträgernummer = result.CostUnitId,
                    .LaufUID = result.BatchId,
                    .ModellUID = result.ModelId,
                    .Wert = result.Value
                }

                results.Add(resultDb)

                ' Each of the seven lists is turned into source rows under its own type; empty
                ' lists add nothing.
                AddNewSources(resultSources, result, result.UsedWorktimes, AbrechnungsmodellDatenquellen.Arbeitszeit, Function(x) x.TimeId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedAbsences, AbrechnungsmodellDatenquellen.Fehlzeit, Function(x) x.AbsenceId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedBookings, AbrechnungsmodellDatenquellen.Buchung, Function(x) x.BookingId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedCompensations, AbrechnungsmodellDatenquellen.ADRAusgleich, Function(x) x.CompensationId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedPerformances, AbrechnungsmodellDatenquellen.Leistungslohn, Function(x) x.PerformanceId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedSettlementSources, AbrechnungsmodellDatenquellen.Nachtrag, Function(x) x.SettlementId, Function(x) x.Value)
                AddNewSources(resultSources, result, result.UsedWageElements, AbrechnungsmodellDatenquellen.Lohnartenzuweisungen, Function(x) x.AssignmentId, Function(x) x.Value)

            Next

            ' Result rows and their source rows are staged on the same context, so a single save
            ' of it writes both.
            context.AbrechnungenSet.AddRange(results)
            context.AbrechnungsquellenSet.AddRange(resultSources)

        End Sub

        ''' <summary>
        ''' Turns each item of one source list into a new source row with a fresh ZuweisungUID.
        ''' Items are not deduplicated: two items with the same key give two rows with the same
        ''' QuellUID.
        ''' </summary>
        Private Shared Sub AddNewSources(Of TType)(newSources As List(Of DataModels.Abrechnungsquellen), ByVal result As ModelResult, ByVal sources As IList(Of TType), ByVal sourceType As AbrechnungsmodellDatenquellen, getKey As Func(Of TType, Guid), getValue As Func(Of TType, Decimal))

            If sources.Count = 0 Then Exit Sub

            Dim newSource As DataModels.Abrechnungsquellen

            For sources_i As Integer = 0 To sources.Count - 1

                Dim source = sources(sources_i)

                'Neue Quelle anlegen
                newSource = New DataModels.Abrechnungsquellen With {
                    .AbrechnungUID = result.ResultId,
                    .QuellenTyp = sourceType,
                    .QuellUID = getKey.Invoke(source),
                    .Wert = getValue.Invoke(source),
                    .ZuweisungUID = Guid.NewGuid
                }

                ' The caller's list collects rows across all results and all source types.
                newSources.Add(newSource)

            Next

        End Sub

    End Class

End Namespace
