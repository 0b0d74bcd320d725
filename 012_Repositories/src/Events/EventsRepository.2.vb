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
            Dim states = context _
                .StatuswerteSet _
                .Where(Function(state) stateIds.Contains(state.StatusUID)) _
                .Select(Function(state) New With {
                            state.StatusUID,
                            state.Symbole.SymbolKlein
                        }) _
                .ToDictionary(Function(x) x.StatusUID, Function(x) x.SymbolKlein)
            For index = 0 To events.Count - 1
                events(index).StateIcon = states(events(index).StateUID.Value)
            Next
        End Sub
#End Region

        Private Function GetListEvents(query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of ListEvent)
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly()
                ' Opening the connection here keeps it open for the event query and every lookup
                ' query that follows, until the context is disposed.
                context.Database.Connection.Open()
                Return GetListEvents(context, query)
            End Using
        End Function

        Private Function GetListEvents(context As Entities, query As Expression(Of Func(Of Model.Events, Boolean))) As List(Of ListEvent)
            ' Events without a start or end time get 00:00, and a missing Id becomes 0.
            Dim midnight = TimeSpan.Zero
            ' ToList loads the events first, so the lookups below fill these same objects in
            ' memory.
            Dim events = context.EventsSet.Where(query).Select(Function(ev) New ListEvent() With {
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
            SetEventData(context, events)
            Return events
        End Function

        Private Sub SetEventData(context As Entities,
                                 events As IEnumerable(Of ListEvent))
            ' The sets hold each id once, so each lookup query sends distinct ids. For example, 5
            ' events sharing 2 categories give 2 ids but 5 events to fill.
            Dim categoryIds As New HashSet(Of Guid)
            Dim groupIds As New HashSet(Of Guid)
            Dim stateIds As New HashSet(Of Guid)
            ' These lists hold only events whose id has a value, so the Add methods can read
            ' .Value without a null check.
            Dim allCategoryIds As New List(Of ListEvent)
            Dim allGroupIds As New List(Of ListEvent)
            Dim allStateIds As New List(Of ListEvent)
            For Each ev In events
                If ev.CategoryUID.HasValue Then
                    categoryIds.Add(ev.CategoryUID.Value)
                    allCategoryIds.Add(ev)
                End If
                If ev.GroupUID.HasValue Then
                    groupIds.Add(ev.GroupUID.Value)
                    allGroupIds.Add(ev)
                End If
                If ev.StateUID.HasValue Then
                    stateIds.Add(ev.StateUID.Value)
                    allStateIds.Add(ev)
                End If
            Next
            AddCategories(context, categoryIds, allCategoryIds)
            AddGroups(context, groupIds, allGroupIds)
            AddStates(context, stateIds, allStateIds)
        End Sub

        Private Sub AddCategories(context As Entities,
                                categoryIds As IEnumerable(Of Guid),
                                events As IEnumerable(Of ListEvent))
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
    End Class
End Namespace
