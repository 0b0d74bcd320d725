' Loads settlement models from the HumanResources entity context and buffers additions, edits and
' deletions in memory until they are written to a context supplied by the caller. GetAll combines
' database rows with the pending in-memory models. Rows whose IDs were changed or deleted are left
' out of the query, so the edited instance appears in their place and deleted ones disappear.
' SaveChanges stages the three buffers on the given context in the order changed, deleted, new,
' but does not commit them. Committing is left to the caller, and ClearChanges empties the
' buffers. Deletion only sets the Storno flag, and account links live in a separate table that is
' synchronised per model.
Imports Lorvator
Imports Models.Settlements
Imports Repositories.Base
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports ExtensionMethods.LinqMethods
Imports StringMethods
Imports DataModelAbrechnungsmodell = Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle
Imports DataModelAbrechnungsmodellKonten = Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle_Konten
Imports DataModelAbrechnungsmodellFehlgründe = Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle_Fehlgründe
Imports DataModelAbrechnungsmodellTypen = Lorvator.DataModels.HumanResources.FST_Abrechnungsmodelle_Typen
Namespace Settlements
    ''' <summary>
    ''' Every public method shares the three pending-change sets below. MarkAsChanged ignores models
    ''' that are already new, and Delete takes a model out of both the new and the changed set.
    ''' </summary>
    Public Class SettlementModelsRepository : Implements Models.Settlements.ISettlementModelsRepository

        ''' <summary>
        ''' Factory that yields a context for each read. GetModels disposes every context it
        ''' obtains, so a factory handing out one shared instance would leave it disposed after the
        ''' first read.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            ' A null factory is rejected here, so the failure happens at construction rather than
            ' later inside GetModels.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Models edited after loading. GetAll returns these instances in place of their database
        ''' rows, and SaveChangedModels copies them onto the stored entities. Duplicates are
        ''' detected by SettlementModel's own equality, which is reference equality unless that type
        ''' overrides Equals.
        ''' </summary>
        Private _changedModels As New HashSet(Of SettlementModel)
        ''' <summary>
        ''' Only the UIDs of models queued for deletion are kept, because SaveDeletedModels needs
        ''' nothing but the key to set Storno.
        ''' </summary>
        Private _deletedModels As New HashSet(Of Guid)
        ''' <summary>
        ''' Models not yet in the database. GetAll returns them, and SaveNewModels inserts every
        ''' field, so later edits to them need no separate tracking.
        ''' </summary>
        Private _newModels As New HashSet(Of SettlementModel)

        Public Sub Add(model As SettlementModel) Implements ISettlementModelsRepository.Add
            ' Null and repeated additions are ignored, so adding the same instance twice queues
            ' only one insert.
            If model Is Nothing OrElse _newModels.Contains(model) Then Return

            _newModels.Add(model)
        End Sub

        Public Sub Delete(model As SettlementModel) Implements ISettlementModelsRepository.Delete
            If model Is Nothing Then Return

            ' A model that was only queued for insertion is dequeued, so nothing reaches the
            ' database. Any other model is treated as stored, and its UID is queued for the soft
            ' delete.
            If _newModels.Contains(model) Then
                _newModels.Remove(model)
            Else
                _deletedModels.Add(model.SettlementModelUID)
            End If

            ' Removing it from the changed set keeps SaveChangedModels from writing the edits of a
            ' deleted model. It also keeps GetAll from still returning that model from memory.
            _changedModels.Remove(model)
        End Sub

        Public Sub MarkAsChanged(model As SettlementModel) Implements ISettlementModelsRepository.MarkAsChanged
            ' New models are skipped because SaveNewModels writes all their fields anyway.
            ' Tracking them as changed as well would make GetAll return them twice.
            If model Is Nothing OrElse _changedModels.Contains(model) OrElse _newModels.Contains(model) Then Return

            _changedModels.Add(model)
        End Sub

        ''' <summary>
        ''' Returns persisted models from GetModels, followed by the changed and then the new
        ''' in-memory models. Example: rows X, Y and Z are stored, Y is marked as changed and Z is
        ''' deleted. The query then returns only X, and the result becomes X, then the edited Y
        ''' instance, then any new models.
        ''' </summary>
        Public Function GetAll(Optional showDeleted As Boolean = False) As IEnumerable(Of SettlementModel) Implements ISettlementModelsRepository.GetAll

            ' showDeleted only filters the database query. Changed and new models are appended
            ' whatever their Storno value.
            Dim allModels As List(Of SettlementModel) = GetModels(showDeleted)

            allModels.AddRange(_changedModels)
            allModels.AddRange(_newModels)

            Return allModels

        End Function

        ''' <summary>
        ''' Reads all persisted models through one context in five queries: four lookups of linked
        ''' IDs and the main model query. The linked IDs are grouped per model UID into dictionaries
        ''' first. They are attached to the projected models only after the main query has been
        ''' materialised.
        ''' </summary>
        Private Function GetModels(Optional showDeleted As Boolean = False) As List(Of SettlementModel)

            Dim result As List(Of SettlementModel)

            ' The context lives only for this read. Entities are projected into new
            ' SettlementModel objects, so the returned models are not entity instances of this
            ' context.
            Using con As Lorvator.DataModels.HumanResources.Entities = _contextFactory.Invoke()

                con.SetAsReadOnly
                ' The connection is opened explicitly, so the queries that follow share one open
                ' connection until the Using block disposes the context.
                con.Database.Connection.Open

                ' Typen holen und das Set ausführen
                Dim absenceTypesDictionary As Dictionary(Of Guid, List(Of Guid)) = (From abs In con.FST_Abrechnungsmodelle_FehlgründeSet _
                                                                                     Select abs.FehlgrundUID, abs.ModellUID _
                                                                                     Group By ModellUID Into Group _
                                                                                    ) _
                                                                                    .ToDictionary( _
                                                                                        Function(x) x.ModellUID, _
                                                                                        Function(x) x.Group.Select(Function(y) y.FehlgrundUID).ToList _
                                                                                    )

                ' Like the absence-reason lookup above, each of these dictionaries maps a model
                ' UID to its list of linked IDs. A key exists only for models with at least one
                ' link, and the assignment loop below relies on that.
                Dim accountsDictionary As Dictionary(Of Guid, List(Of Guid)) = (From acc In con.FST_Abrechnungsmodelle_KontenSet _
                                                                                Select acc.ModellUID, acc.KontoUID _
                                                                                Group By ModellUID Into Group _
                                                                               ) _
                                                                               .ToDictionary( _
                                                                                   Function(x) x.ModellUID, _
                                                                                   Function(x) x.Group.Select(Function(y) y.KontoUID).ToList _
                                                                               )


                ' This lookup and the next one read the same type assignment table. They differ
                ' only in the Typ value of the linked type record, 49 here and 60 below, and fill
                ' PerformanceTypes and SettlementTypes respectively.
                Dim performanceTypesDictionary As Dictionary(Of Guid, List(Of Guid)) = (From type In con.FST_Abrechnungsmodelle_TypenSet _
                                                                                        Where type.Typen.Typ = 49 _
                                                                                        Select type.ModellUID, type.TypUID _
                                                                                        Group By ModellUID Into Group _
                                                                                       ) _
                                                                                       .ToDictionary( _
                                                                                           Function(x) x.ModellUID, _
                                                                                           Function(x) x.Group.Select(Function(y) y.TypUID).ToList _
                                                                                       )

                Dim settlementTypesDictionary As Dictionary(Of Guid, List(Of Guid)) = (From type In con.FST_Abrechnungsmodelle_TypenSet _
                                                                                       Where type.Typen.Typ = 60 _
                                                                                       Select type.ModellUID, type.TypUID _
                                                                                       Group By ModellUID Into Group _
                                                                                      ) _
                                                                                      .ToDictionary( _
                                                                                          Function(x) x.ModellUID, _
                                                                                          Function(x) x.Group.Select(Function(y) y.TypUID).ToList _
                                                                                      )

                ' Changed IDs, deleted IDs and Guid.Empty are kept out of the query. GetAll
                ' appends the changed models from memory, deleted ones vanish even before
                ' SaveChanges runs, and a row with an empty UID is never returned.
                Dim excludedModelIds As IEnumerable(Of Guid) = _changedModels.Select(Function(x) x.SettlementModelUID).Union(_deletedModels).Union({Guid.Empty})

                'Es werden nur Change-Tracking an die Models gehängt - alle anderen Relevanten Ids sofort mit Enumerable.ToList()
                result = con.FST_AbrechnungsmodelleSet _
                    .Where( _
                        Function(model As DataModelAbrechnungsmodell) _
                        Not excludedModelIds.Contains(model.AbrechnungsmodellUID) AndAlso _
                        (showDeleted OrElse Not (model.Storno)) _
                    ) _
                    .Select(Function(model As DataModelAbrechnungsmodell) New SettlementModel() With { _
                        .AccountCategoryId = model.KontoKategorieUID, _
                        .AccountGroupId = model.KontoGruppeUID, _
                        .Color = model.Farbe, _
                        .CostcenterSelection = model.KostenstellenQuelle, _
                        .CostUnitSelection = model.KostenträgerQuelle, _
                        .DayBeforeHolidays = model.TagVorFT, _
                        .DayBeforeSpecialHolidays = model.TagVorFT2, _
                        .DependencyPrio = If(model.AbhängigkeitenPrio, 0), _
                        .DisplayGroup = model.Anzeigegruppe, _
                        .DisplaySort = model.AnzeigeSort, _
                        .FactorSource = model.Faktorquelle, _
                        .Fr = model.Fr, _
                        .FT1 = model.FT1, _
                        .FT2 = model.FT2, _
                        .IntervalEnd = model.IntervallEnde, _
                        .IntervalStart = model.IntervallBeginn, _
                        .IsEndtimeOfFollowDay = model.IstEndzeitDesFolgetages, _
                        .TimesDuration = model.Dauer, _
                        .MinimumdurationInTimespan = model.MindestdauerInZeitraum, _
                        .Mo = model.Mo, _
                        .MoneyAccountId = model.GeldkontoUID, _
                        .NameLong = model.Bezeichnung, _
                        .NameShort = model.Kürzel, _
                        .NegateValues = model.WerteUmkehren, _
                        .NotIfStartBefore = model.NichtWennBeginnAnVortag, _
                        .OnlyIfStartedAtDayBefore = model.NurWennBeginnAnVortag, _
                        .OvertimeComparison = model.MehrarbeitsVergleich, _
                        .ReduceByBreaktime = model.Pausenabzug, _
                        .ReduceByIncludedOvertime = model.InklusivstundenAbziehen, _
                        .Sa = model.Sa, _
                        .SettlementModelID = model.AbrechnungsmodellId, _
                        .SettlementModelUID = model.AbrechnungsmodellUID, _
                        .SortId = model.SortId, _
                        .SummaryThresholdMaximum = model.VergleichsschwelleMax, _
                        .SummaryThresholdMinimum = model.VergleichsschwelleMin, _
                        .SourceFrom = model.QuellzeitraumVon, _
                        .SourceType = model.QuellTyp, _
                        .SourceUntil = model.QuellzeitraumBis, _
                        .SurchargeGroupId = model.ZuschlagsgruppeUID, _
                        .Storno = model.Storno, _
                        .Su = model.So, _
                        .Th = model.Do, _
                        .TimesDurationOption = model.DauerOption, _
                        .TimesStarted = model.BeginnZeit, _
                        .TimesStartedOption = model.BeginnOption, _
                        .TimesEnded = model.EndeZeit, _
                        .TimesEndedOption = model.EndeOption, _
                        .Tu = model.Di, _
                        .UseAccountsFilter = model.KontenauswahlEinschränken, _
                        .Valuefactor = model.Wertefaktor, _
                        .ValueType = model.WerteTyp, _
                        .WageTypKey = model.LohnartenSchlüssel, _
                        .WageTypName = model.LohnartenBezeichnung, _
                        .We = model.Mi _
                        } _
                    ).ToList()

                ' Shared output variable for TryGetValue. On a hit the model receives the list
                ' object stored in the dictionary.
                Dim types As List(Of Guid) = Nothing

                'Typ-Zuweisungen setzen (können erst hier statt finden, da dies vor dem Zusatndekommen der read-only Verbindung zu Lesen Probleme macht.
                For Each model As SettlementModel In result
                    ' The properties are assigned only on a hit. Models without a dictionary entry
                    ' keep whatever AbsenceTypes, BookingAccounts, PerformanceTypes or
                    ' SettlementTypes value they were constructed with.
                    If absenceTypesDictionary.TryGetValue(model.SettlementModelUID, types) Then model.AbsenceTypes = types
                    If accountsDictionary.TryGetValue(model.SettlementModelUID, types) Then model.BookingAccounts = types
                    If performanceTypesDictionary.TryGetValue(model.SettlementModelUID, types) Then model.PerformanceTypes = types
                    If settlementTypesDictionary.TryGetValue(model.SettlementModelUID, types) Then model.SettlementTypes = types
                Next

            End Using

            ' The list is created fresh for each call, and GetAll appends the in-memory models to
            ' it directly.
            Return result

        End Function

        ''' <summary>
        ''' Discards all pending work without touching the database. Afterwards GetAll shows the
        ''' stored state again, so models whose deletion was never committed reappear.
        ''' </summary>
        Public Sub ClearChanges() Implements ISettlementModelsRepository.ClearChanges
            _changedModels.Clear()
            _deletedModels.Clear()
            _newModels.Clear()
        End Sub

        ''' <summary>
        ''' Only stages updates, soft deletes and inserts on the supplied context. It neither
        ''' commits them nor clears the pending sets. The caller commits the context and then calls
        ''' ClearChanges; calling this method again before that would stage the same inserts a
        ''' second time.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)

            ' Each step is skipped when its set is empty, so no query runs for it. Changed models
            ' are written first, then soft deletes, then inserts.
            If _changedModels.Count > 0 Then SaveChangedModels(context)
            If _deletedModels.Count > 0 Then SaveDeletedModels(context)
            If _newModels.Count > 0 Then SaveNewModels(context)

        End Sub

        Private Sub SaveChangedModels(ByVal context As Lorvator.DataModels.HumanResources.Entities)

            ' The changed UIDs are collected into a list so the entity queries below can filter on
            ' them with Contains.
            Dim changedModelIds As List(Of Guid) = (From model As SettlementModel In _changedModels Select model.SettlementModelUID).ToList

            ' Geänderte DB-Modelle ermitteln
            Dim modifiedDbModels As Dictionary(Of Guid, DataModelAbrechnungsmodell) = context.FST_AbrechnungsmodelleSet _
                .Where(Function(x As DataModelAbrechnungsmodell) changedModelIds.Contains(x.AbrechnungsmodellUID)) _
                .ToDictionary( _
                    Function(x As DataModelAbrechnungsmodell) x.AbrechnungsmodellUID, _
                    Function(x As DataModelAbrechnungsmodell) x _
                )

            ' Relevante Kontozuweisungen ermitteln
            Dim modifiedDbModelAccounts As List(Of DataModelAbrechnungsmodellKonten) = context.FST_Abrechnungsmodelle_KontenSet _
                .Where(Function(x As DataModelAbrechnungsmodellKonten) changedModelIds.Contains(x.ModellUID)) _
                .ToList

            ' All account links of all changed models are fetched in one query and handed to
            ' UpdateModelAccounts. That method picks out each model's own rows, so no query runs
            ' per model.
            Dim dbModel As DataModelAbrechnungsmodell = Nothing
            For i As Integer = 0 To _changedModels.Count - 1
                Dim model As SettlementModel = _changedModels(i)
                ' A changed model whose UID has no row in the table is skipped without an error,
                ' so neither its fields nor its account links are written.
                If Not modifiedDbModels.TryGetValue(model.SettlementModelUID, dbModel) Then Continue For
                UpdateDbModel(dbModel, model)
                ' Accounts are synchronised only for models found above, and only after their
                ' other fields have been copied.
                UpdateModelAccounts(context, model, modifiedDbModelAccounts)
            Next

        End Sub

        ''' <summary>
        ''' Copies every stored field from the domain model onto an existing entity. The UID is not
        ''' assigned because it is the lookup key. When a column is added, this list must stay in
        ''' step with CreateDbModel and the projection in GetModels. The weekday flags pair Tu with
        ''' Di, We with Mi, Th with Do and Su with So.
        ''' </summary>
        Private Sub UpdateDbModel(dbModel As DataModelAbrechnungsmodell, model As SettlementModel)

            ' GetModels turned a stored null priority into 0. For a loaded model that 0 is written
            ' back here.
            dbModel.AbhängigkeitenPrio = model.DependencyPrio
            dbModel.AbrechnungsmodellId = model.SettlementModelID
            dbModel.Anzeigegruppe = model.DisplayGroup
            dbModel.AnzeigeSort = model.DisplaySort
            dbModel.BeginnOption = model.TimesStartedOption
            dbModel.BeginnZeit = model.TimesStarted
            dbModel.Bezeichnung = model.NameLong
            dbModel.Dauer = model.TimesDuration
            dbModel.DauerOption = model.TimesDurationOption
            dbModel.Di = model.Tu
            dbModel.Do = model.Th
            dbModel.EndeOption = model.TimesEndedOption
            dbModel.EndeZeit = model.TimesEnded
            dbModel.Faktorquelle = model.FactorSource
            dbModel.Farbe = model.Color
            dbModel.Fr = model.Fr
            dbModel.FT1 = model.FT1
            dbModel.FT2 = model.FT2
            dbModel.GeldkontoUID = model.MoneyAccountId
            dbModel.InklusivstundenAbziehen = model.ReduceByIncludedOvertime
            dbModel.IntervallBeginn = model.IntervalStart
            dbModel.IntervallEnde = model.IntervalEnd
            dbModel.IstEndzeitDesFolgetages = model.IsEndtimeOfFollowDay
            dbModel.KontenauswahlEinschränken = model.UseAccountsFilter
            dbModel.KontoGruppeUID = model.AccountGroupId
            dbModel.KontoKategorieUID = model.AccountCategoryId
            dbModel.KostenstellenQuelle = model.CostcenterSelection
            dbModel.KostenträgerQuelle = model.CostUnitSelection
            dbModel.Kürzel = model.NameShort
            dbModel.LohnartenBezeichnung = model.WageTypName
            dbModel.LohnartenSchlüssel = model.WageTypKey
            dbModel.MehrarbeitsVergleich = model.OvertimeComparison
            dbModel.Mi = model.We
            dbModel.MindestdauerInZeitraum = model.MinimumdurationInTimespan
            dbModel.Mo = model.Mo
            dbModel.NichtWennBeginnAnVortag = model.NotIfStartBefore
            dbModel.NurWennBeginnAnVortag = model.OnlyIfStartedAtDayBefore
            dbModel.Pausenabzug = model.ReduceByBreaktime
            dbModel.QuellTyp = model.SourceType
            dbModel.QuellzeitraumBis = model.SourceUntil
            dbModel.QuellzeitraumVon = model.SourceFrom
            dbModel.Sa = model.Sa
            dbModel.So = model.Su
            dbModel.SortId = model.SortId
            ' Storno is copied as well, so a changed model can be cancelled or restored through
            ' this path, not only through Delete.
            dbModel.Storno = model.Storno
            dbModel.TagVorFT = model.DayBeforeHolidays
            dbModel.TagVorFT2 = model.DayBeforeSpecialHolidays
            dbModel.VergleichsschwelleMax = model.SummaryThresholdMaximum
            dbModel.VergleichsschwelleMin = model.SummaryThresholdMinimum
            dbModel.Wertefaktor = model.Valuefactor
            dbModel.WerteTyp = model.ValueType
            dbModel.WerteUmkehren = model.NegateValues
            dbModel.ZuschlagsgruppeUID = model.SurchargeGroupId

        End Sub

        ''' <summary>
        ''' Brings a model's stored account link rows in line with model.BookingAccounts. Missing
        ''' links are added with a new ZuweisungUID, and stored links the model no longer lists are
        ''' removed. Example: stored links are A and B, and the model lists B and C. Then C is
        ''' added, A is removed and B stays untouched. BookingAccounts must not be Nothing, since
        ''' its Count is read.
        ''' </summary>
        Private Sub UpdateModelAccounts(context As Lorvator.DataModels.HumanResources.Entities, model As SettlementModel, accounts As List(Of DataModelAbrechnungsmodellKonten))

            Dim dbModelAccounts As New List(Of DataModelAbrechnungsmodellKonten)
            Dim dbAccountIds As New HashSet(Of Guid)

            For i As Integer = 0 To accounts.Count - 1
                Dim account As DataModelAbrechnungsmodellKonten = accounts(i)
                ' The list holds the links of every changed model, so rows belonging to other
                ' models are filtered out here.
                If account.ModellUID <> model.SettlementModelUID Then Continue For
                dbModelAccounts.Add(account)
                ' The set gives quick lookups for the add check below. If a KontoUID is stored
                ' twice, it appears only once here.
                dbAccountIds.Add(account.KontoUID)
            Next

            For i As Integer = 0 To model.BookingAccounts.Count - 1
                Dim modelAccountId As Guid = model.BookingAccounts(i)
                ' dbAccountIds is not updated inside this loop. An account listed twice in
                ' BookingAccounts therefore produces two new link rows.
                If Not _
                        dbAccountIds.Contains(modelAccountId) _
                        Then context.FST_Abrechnungsmodelle_KontenSet.Add( _
                            New DataModelAbrechnungsmodellKonten() With {.KontoUID = modelAccountId, .ModellUID = model.SettlementModelUID, .ZuweisungUID = Guid.NewGuid} _
                        )
            Next

            ' RemoveRange receives a filtered sequence, which is empty when every stored link is
            ' still wanted. The Count guard skips the call only when the model had no stored links
            ' at all.
            If dbModelAccounts.Count > 0 Then context.FST_Abrechnungsmodelle_KontenSet.RemoveRange(
                dbModelAccounts.Where(
                    Function(x As DataModelAbrechnungsmodellKonten) Not model.BookingAccounts.Contains(x.KontoUID)
                )
            )

        End Sub

        ''' <summary>
        ''' Matching rows get Storno set to True instead of being removed. GetModels then hides them
        ''' unless showDeleted is passed, and their account links remain in the table. Queued IDs
        ''' without a row are ignored.
        ''' </summary>
        Private Sub SaveDeletedModels(ByVal context As Lorvator.DataModels.HumanResources.Entities)

            For Each model As DataModelAbrechnungsmodell In context.FST_AbrechnungsmodelleSet.Where(Function(x) _deletedModels.Contains(x.AbrechnungsmodellUID))
                model.Storno = True
            Next

        End Sub

        ''' <summary>
        ''' Builds the entities for all new models first and then adds them in two batches: model
        ''' rows, then account links.
        ''' </summary>
        Private Sub SaveNewModels(ByVal context As Lorvator.DataModels.HumanResources.Entities)

            Dim dbModels As New List(Of DataModelAbrechnungsmodell)
            Dim dbAccounts As New List(Of DataModelAbrechnungsmodellKonten)

            For i As Integer = 0 To _newModels.Count - 1
                Dim model As SettlementModel = _newModels(i)
                dbModels.Add(CreateDbModel(model))
                ' Each account in BookingAccounts becomes a link row with a fresh ZuweisungUID
                ' pointing at the model's SettlementModelUID. The UID must therefore already be
                ' set on the domain model. A model saved with Guid.Empty would also be hidden by
                ' GetModels.
                If model.BookingAccounts.Count > 0 Then _
                    dbAccounts.AddRange(model.BookingAccounts.Select(Function(x As Guid) New DataModelAbrechnungsmodellKonten() With {.KontoUID = x, .ModellUID = model.SettlementModelUID, .ZuweisungUID = Guid.NewGuid}).ToList)
            Next

            context.FST_AbrechnungsmodelleSet.AddRange(dbModels)
            ' The link batch is added only when at least one new model listed accounts.
            If dbAccounts.Count > 0 Then context.FST_Abrechnungsmodelle_KontenSet.AddRange(dbAccounts)

        End Sub

        ''' <summary>
        ''' Maps a domain model to a new entity using the same field pairs as UpdateDbModel, plus
        ''' AbrechnungsmodellUID, which takes the UID already set on the model. The entity reaches
        ''' the context only when SaveNewModels adds it.
        ''' </summary>
        Private Function CreateDbModel(model As SettlementModel) As DataModelAbrechnungsmodell

            Return New DataModelAbrechnungsmodell() With { _
                            .AbhängigkeitenPrio = model.DependencyPrio, _
                            .AbrechnungsmodellId = model.SettlementModelID, _
                            .AbrechnungsmodellUID = model.SettlementModelUID, _
                            .Anzeigegruppe = model.DisplayGroup, _
                            .AnzeigeSort = model.DisplaySort, _
                            .BeginnOption = model.TimesStartedOption, _
                            .BeginnZeit = model.TimesStarted, _
                            .Bezeichnung = model.NameLong, _
                            .Dauer = model.TimesDuration, _
                            .DauerOption = model.TimesDurationOption, _
                            .Di = model.Tu, _
                            .Do = model.Th, _
                            .EndeOption = model.TimesEndedOption, _
                            .EndeZeit = model.TimesEnded, _
                            .Faktorquelle = model.FactorSource, _
                            .Farbe = model.Color, _
                            .Fr = model.Fr, _
                            .FT1 = model.FT1, _
                            .FT2 = model.FT2, _
                            .GeldkontoUID = model.MoneyAccountId, _
                            .InklusivstundenAbziehen = model.ReduceByIncludedOvertime, _
                            .IntervallBeginn = model.IntervalStart, _
                            .IntervallEnde = model.IntervalEnd, _
                            .IstEndzeitDesFolgetages = model.IsEndtimeOfFollowDay, _
                            .KontenauswahlEinschränken = model.UseAccountsFilter, _
                            .KontoGruppeUID = model.AccountGroupId, _
                            .KontoKategorieUID = model.AccountCategoryId, _
                            .KostenstellenQuelle = model.CostcenterSelection, _
                            .KostenträgerQuelle = model.CostUnitSelection, _
                            .Kürzel = model.NameShort, _
                            .LohnartenBezeichnung = model.WageTypName, _
                            .LohnartenSchlüssel = model.WageTypKey, _
                            .MehrarbeitsVergleich = model.OvertimeComparison, _
                            .Mi = model.We, _
                            .MindestdauerInZeitraum = model.MinimumdurationInTimespan, _
                            .Mo = model.Mo, _
                            .NichtWennBeginnAnVortag = model.NotIfStartBefore, _
                            .NurWennBeginnAnVortag = model.OnlyIfStartedAtDayBefore, _
                            .Pausenabzug = model.ReduceByBreaktime, _
                            .QuellTyp = model.SourceType, _
                            .QuellzeitraumBis = model.SourceUntil, _
                            .QuellzeitraumVon = model.SourceFrom, _
                            .Sa = model.Sa, _
                            .So = model.Su, _
                            .SortId = model.SortId, _
                            .Storno = model.Storno, _
                            .TagVorFT = model.DayBeforeHolidays, _
                            .TagVorFT2 = model.DayBeforeSpecialHolidays, _
                            .VergleichsschwelleMax = model.SummaryThresholdMaximum, _
                            .VergleichsschwelleMin = model.SummaryThresholdMinimum, _
                            .Wertefaktor = model.Valuefactor, _
                            .WerteTyp = model.ValueType, _
                            .WerteUmkehren = model.NegateValues, _
                            .ZuschlagsgruppeUID = model.SurchargeGroupId _
                            }

        End Function

    End Class

End Namespace
