Imports System.Data.Entity
Imports System.Linq.Expressions
Imports DynamicInterfaceProxy
Imports ExtensionMethods.EnumerableExtensions
Imports ExtensionMethods.QueryExtensions
Imports Lorvator.DataModels.HumanResources
Imports Model = Lorvator.DataModels.HumanResources
Imports HumanResources.Helpers
Imports Models.Events

Namespace Events
    Partial Public Class EventsRepository


#Region " Set Event States "

        ''' <summary>
        ''' Every event passed in must have a StateUID whose state row exists; a null StateUID or an
        ''' unmatched id makes the icon lookup throw.
        ''' </summary>
        Private Shared Sub SetStates(context As Entities,
                                     stateIds As IEnumerable(Of Guid),
                                     events As List(Of [Event]))
            ' Skips the state query when there is nothing to fill.
            If events.Count = 0 Then Return
            ' One query reads the small icon of each requested state through its symbol link. The
            ' result is keyed by state id for the loop below.
            Dim states = context _
                .StatuswerteSet _
                .Where(Function(state) stateIds.Contains(state.StatusUID)) _
                .Select(Function(state) New With {
                            state.StatusUID,
                            state.Symbole.SymbolKlein
                        }) _
                .ToDictionary(Function(x) x.StatusUID, Function(x) x.SymbolKlein)
            ' Fills the icon on the same objects the caller holds, in place.
            For index = 0 To events.Count - 1
                events(index).StateIcon = states(events(index).StateUID.Value)
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Gives each call its own short-lived context.
        ''' </summary>
        Private Function GetListEvents(query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of ListEvent)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' Opening the connection here keeps it open for the event query and every lookup
                ' query that follows, until the context is disposed.
                context.Database.Connection.Open()
                ' The list is fully built before the context is disposed, so nothing reads from it
                ' lazily afterwards.
                Return GetListEvents(context, query)
            End Using
        End Function

        ''' <summary>
        ''' This overload works on the caller's context, so SearchEvents can run its visibility
        ''' filter and the lookups here on one context.
        ''' </summary>
        Private Function GetListEvents(context As Entities, query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of ListEvent)
            ' Events without a start or end time get 00:00, and a missing Id becomes 0.
            Dim midnight = TimeSpan.Zero
            ' ToList loads the events first, so the lookups below fill these same objects in
            ' memory; the rows are loaded before the projection, as MySQL hands a time's
            ' COALESCE back as text.
            Dim events = context.EventsSet.Where(query).AsNoTracking().ToList().Select(Function(ev) New ListEvent() With {
                    .CategoryUID = ev.EventKategorieUID,
                    .Color = ev.Farbe,
                    .EventEnd = ev.EndeDatum,
                    .EventEndTime = If(ev.EndeZeit, midnight),
                    .EventStart = ev.StartDatum,
                    .EventStartTime = If(ev.StartZeit, midnight),
                    .EventUID = ev.EventUID,
                    .GroupUID = ev.EventGruppeUID,
                    .Id = If(ev.Id, 0),
                    .IdPrefix = ev.IdPrefix,
                    .IdSuffix = ev.IdSuffix,
                    .IsTemplate = ev.IstVorlage,
                    .Name = ev.Bezeichnung,
                    .PreparationEnd = ev.EndeNachbereitung,
                    .PreparationStart = ev.StartVorbereitung,
                    .StateUID = ev.StatusUID
                }).ToList
            ' Fills the category, group and state fields of these same objects, after the main
            ' query.
            SetEventData(context, events)
            Return events
        End Function

        ''' <summary>
        ''' Makes at most one query per lookup kind, however many events there are. An event without
        ''' a given id is left out of that kind, so its fields of that kind keep their defaults.
        ''' </summary>
        Private Sub SetEventData(context As Entities,
                                 events As IEnumerable(Of ListEvent))
            ' The sets hold each id once, so each lookup query sends distinct ids. For example, 5
            ' events sharing 2 categories give 2 ids but 5 events to fill.
            Dim categoryIds As New HashSet(Of Guid)
            Dim groupIds As New HashSet(Of Guid)
            Dim stateIds As New HashSet(Of Guid)
            ' These lists hold only events whose id has a value, so the Add methods can read
            ' .Value without a null check.
            Dim eventsWithCategory As New List(Of ListEvent)
            Dim eventsWithGroup As New List(Of ListEvent)
            Dim eventsWithState As New List(Of ListEvent)
            For Each ev In events
                If ev.CategoryUID.HasValue Then
                    categoryIds.Add(ev.CategoryUID.Value)
                    eventsWithCategory.Add(ev)
                End If
                If ev.GroupUID.HasValue Then
                    groupIds.Add(ev.GroupUID.Value)
                    eventsWithGroup.Add(ev)
                End If
                If ev.StateUID.HasValue Then
                    stateIds.Add(ev.StateUID.Value)
                    eventsWithState.Add(ev)
                End If
            Next
            ' The group and state lookups work the same way, and each needs every listed id to
            ' match a row.
            AddCategories(context, categoryIds, eventsWithCategory)
            AddGroups(context, groupIds, eventsWithGroup)
            AddStates(context, stateIds, eventsWithState)
        End Sub

        Private Sub AddCategories(context As Entities,
                                categoryIds As IEnumerable(Of Guid),
                                events As IEnumerable(Of ListEvent))
            ' One query loads only the requested categories, with the fields the list view shows.
            Dim categories = context.KategorienSet.
                Where(Function(x) categoryIds.Contains(x.KategorieUID)).
                Select(Function(x) New With {
                       x.KategorieUID,
                       x.Bezeichnung,
                       x.SortId,
                       x.Farbe
                       }).
                ToDictionary(Function(x) x.KategorieUID)
            ' Every category id must have matched a row, or the dictionary lookup throws.
            For Each ev In events
                With categories(ev.CategoryUID.Value)
                    ev.CategoryName = .Bezeichnung
                    ev.CategorySortId = .SortId
                    ev.CategoryColor = .Farbe
                End With
            Next
        End Sub
        ''' <summary>
        ''' Unlike GetListEvents, this does not open the connection up front before its queries.
        ''' </summary>
        Private Function GetEvents(query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of [Event])
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                Return GetEvents(context, query)
            End Using
        End Function

        ''' <summary>
        ''' Builds full Event objects for editing. Only the state icon is looked up afterwards, and
        ''' the category, group and state names are not.
        ''' </summary>
        Private Function GetEvents(context As Entities, query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of [Event])
            ' Loaded as rows first: the times are nullable columns that get 00:00 here.
            Dim events = context.EventsSet.Where(query).AsNoTracking().ToList().Select(Function(ev) New [Event]() With {
                    .AmountChildren = ev.AnzahlKinder,
                    .BusinessId = ev.BetriebUID,
                    .CategoryUID = ev.EventKategorieUID,
                    .Color = ev.Farbe,
                    .ContactUID = ev.Ansprechpartner1UID,
                    .CostsBudget = ev.BudgetKosten,
                    .CustomerAddressUID = ev.KundenadresseUID,
                    .CustomerUID = ev.KundeUID,
                    .EventEnd = ev.EndeDatum,
                    .EventEndTime = If(ev.EndeZeit, TimeSpan.Zero),
                    .EventStart = ev.StartDatum,
                    .EventStartTime = If(ev.StartZeit, TimeSpan.Zero),
                    .EventUID = ev.EventUID,
                    .GroupUID = ev.EventGruppeUID,
                    .HasMultipleDays = ev.Mehrtägig,
                    .HoursBudget = ev.BudgetStunden,
                    .Id = If(ev.Id, 0),
                    .IdPrefix = ev.IdPrefix,
                    .IdSuffix = ev.IdSuffix,
                    .IsTemplate = ev.IstVorlage,
                    .MaximumNumberOfPersons = ev.AnzahlGästeBis,
                    .MinimumNumberOfPersons = ev.AnzahlPersonen,
                    .Name = ev.Bezeichnung,
                    .Note = ev.Notiz,
                    .ParentUID = ev.ParentUID,
                    .PreparationEnd = ev.EndeNachbereitung,
                    .PreparationStart = ev.StartVorbereitung,
                    .RootUID = ev.RootUID,
                    .Shortname = ev.Kürzel,
                    .StateUID = ev.StatusUID,
                    .Visibility = CType(ev.Sichtbarkeitsberechtigung, HumanResourcesEnums.Events.EventVisibilities),
                    .VisibleInPortal = ev.InMitarbeiterPortalAnzeigen,
                    .VisibleInPortalFrom = ev.AnzeigenAb,
                    .WishesUntil = ev.WunschDeadline
                }).ToList()
            ' Only events with a state get an icon. Example: 4 events sharing 2 states query 2 ids
            ' and fill 4 icons, while an event without a state keeps its icon unset.
            Dim withState = events.Where(Function(ev) ev.StateUID.HasValue).ToList()
            SetStates(context, withState.Select(Function(ev) ev.StateUID.Value).Distinct().ToList(), withState)
            ' The result holds every matched event, including those without a state.
            Return events
        End Function

        ''' <summary>
        ''' Not cancelled events that overlap the days from startDate to endDate; with the preparation
        ''' days, an event also counts while it is prepared or wound up.
        ''' </summary>
        Private Shared Function GetIntervalQuery(startDate As Date, endDate As Date, includePreparing As Boolean) As Expression(Of Func(Of Model.Events, Boolean))
            ' Both bounds are cut to the day, so times passed in do not matter. An event that ends
            ' on the first day or starts on the last day still counts.
            Dim firstDay = startDate.Date
            Dim lastDay = endDate.Date
            ' Where a preparation or wind-up date is missing, the event's own date is used.
            ' Example: an event from the 10th to the 12th, prepared from the 8th and wound up
            ' until the 14th, matches a search of the 13th alone only here. Without preparation,
            ' 12 ≥ 13 fails.
            If includePreparing Then
                Return Function(ev) Not ev.Storniert AndAlso
                                    If(ev.StartVorbereitung, ev.StartDatum) <= lastDay AndAlso
                                    If(ev.EndeNachbereitung, ev.EndeDatum) >= firstDay
            End If
            ' Overlap test on the event's own dates: it starts by the last day and ends on or
            ' after the first day.
            Return Function(ev) Not ev.Storniert AndAlso ev.StartDatum <= lastDay AndAlso ev.EndeDatum >= firstDay
        End Function

        Public Function GetEvents(startDate As Date, endDate As Date, Optional includePreparing As Boolean = True) As IList(Of [Event]) Implements IEventsRepository.GetEvents
            ' Preparation days count unless the caller passes False.
            Return GetEvents(GetIntervalQuery(startDate, endDate, includePreparing))
        End Function

        ''' <summary>
        ''' A missing category or group means any, and the empty Guid from GetValueOrDefault is then
        ''' never compared. onlyTemplates must match exactly, so False returns only events that are
        ''' not templates.
        ''' </summary>
        Public Function GetEvents(startDate As Date, endDate As Date, category As Guid?, [group] As Guid?, onlyTemplates As Boolean) As IList(Of ListEvent) Implements IEventsRepository.GetEvents
            Dim anyCategory = Not category.HasValue
            Dim anyGroup = Not [group].HasValue
            Dim categoryId = category.GetValueOrDefault()
            Dim groupId = [group].GetValueOrDefault()
            ' The preparation days never count in this overload.
            Return GetListEvents(GetIntervalQuery(startDate, endDate, False).AndAlso(
                                 Function(ev) (anyCategory OrElse ev.EventKategorieUID = categoryId) AndAlso
                                              (anyGroup OrElse ev.EventGruppeUID = groupId) AndAlso
                                              ev.IstVorlage = onlyTemplates))
        End Function

        ''' <summary>
        ''' A null or empty list means no filter of that kind. Example: states {A} with no
        ''' categories or groups gives events in state A of any category and group.
        ''' </summary>
        Public Function GetEvents(startDate As Date, endDate As Date, states As IEnumerable(Of Guid), categories As IEnumerable(Of Guid), groups As IEnumerable(Of Guid)) As IList(Of ListEvent) Implements IEventsRepository.GetEvents
            Dim stateIds = If(states, {}).ToList()
            Dim categoryIds = If(categories, {}).ToList()
            Dim groupIds = If(groups, {}).ToList()
            Dim anyState = stateIds.Count = 0
            Dim anyCategory = categoryIds.Count = 0
            Dim anyGroup = groupIds.Count = 0
            Return GetListEvents(GetIntervalQuery(startDate, endDate, False).AndAlso(
                                 Function(ev) (anyState OrElse stateIds.Contains(ev.StatusUID.Value)) AndAlso
                                              (anyCategory OrElse categoryIds.Contains(ev.EventKategorieUID.Value)) AndAlso
                                              (anyGroup OrElse groupIds.Contains(ev.EventGruppeUID.Value))))
        End Function

        Public Function GetEvents(search As String) As IList(Of ListEvent) Implements IEventsRepository.GetEvents
            ' IndexOf rather than Contains: MySQL's EF provider puts the parameter's name into a LIKE.
            Dim text = If(search, String.Empty)
            ' Not limited by date; cancelled events are left out. A null search is treated as an
            ' empty one.
            Return GetListEvents(Function(ev) Not ev.Storniert AndAlso (ev.Bezeichnung.IndexOf(text) >= 0 OrElse ev.Kürzel.IndexOf(text) >= 0))
        End Function

        Public Function GetTemplates(businessIds As IEnumerable(Of Guid)) As IList(Of [Event]) Implements IEventsRepository.GetTemplates
            Dim ids = If(businessIds, {}).ToList()
            ' Cancelled templates are left out, and a null or empty id list matches no business,
            ' so the result is then empty.
            Return GetEvents(Function(ev) ev.IstVorlage AndAlso Not ev.Storniert AndAlso ids.Contains(ev.BetriebUID))
        End Function

        ''' <summary>
        ''' Events of the day (or of the search range) whose name or short name holds the search text,
        ''' limited to what the user's employment may see; Source tells how the user is linked.
        ''' </summary>
        Public Function SearchEvents(parameters As Search.EventSearchParameters) As IList(Of Search.SearchEventResult) Implements IEventsRepository.SearchEvents
            ' Without a time range, both ends are the given day, so one day is searched.
            Dim fromDay = If(parameters.UseTimeRange, parameters.SearchRangeFrom, parameters.Day)
            Dim untilDay = If(parameters.UseTimeRange, parameters.SearchRangeUntil, parameters.Day)
            Dim text = If(parameters.SearchText, String.Empty)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                Dim query = GetIntervalQuery(fromDay, untilDay, parameters.IncludePreparing).AndAlso(
                    Function(ev) ev.Bezeichnung.IndexOf(text) >= 0 OrElse ev.Kürzel.IndexOf(text) >= 0)
                ' When this gives Nothing, the user's visibility adds no limit.
                Dim visibility = EventSearchQueries.GetEventVisibilityQuery(context, EventSearchQueries.VisibilityQueryParameters.FromEventSearchParameters(parameters))
                If visibility IsNot Nothing Then query = query.AndAlso(visibility)
                ' Runs on this same context, so the list query, its lookups and the editor query
                ' below share it.
                Dim results = GetListEvents(context, query).Select(Function(ev) Search.SearchEventResult.Create(ev)).ToList()
                ' Source is set only when a user employment is given; otherwise it keeps whatever
                ' SearchEventResult.Create set.
                If parameters.UserEmploymentId.HasValue Then
                    Dim employmentId = parameters.UserEmploymentId.Value
                    Dim eventIds = results.Select(Function(ev) ev.EventUID).ToList()
                    ' One query loads this employment's editor rows for all found events, not one
                    ' query per event.
                    Dim functions = context.EventbearbeiterSet.Where(Function(editor) editor.BeschäftigungUID = employmentId AndAlso eventIds.Contains(editor.EventUID)).
                        Select(Function(editor) New With {editor.EventUID, editor.Funktion}).ToList()
                    For Each result In results
                        Dim roles = functions.Where(Function(editor) editor.EventUID = result.EventUID).ToList()
                        ' Creator wins over any other function, any other editor row gives
                        ' IsEditor, and no row gives Employment. Example: rows Editor and Creator
                        ' on one event give IsCreator.
                        result.Source = If(roles.Any(Function(editor) editor.Funktion = HumanResourcesEnums.Events.Bearbeiterfunktionen.Creator), Search.UserEmploymentEventSource.IsCreator,
                                           If(roles.Count > 0, Search.UserEmploymentEventSource.IsEditor, Search.UserEmploymentEventSource.Employment))
                    Next
                End If
                Return results
            End Using
        End Function
    End Class
End Namespace
