' Keeps roadmap inserts, edits and deletions in memory until a save writes them through an Entity
' Framework context, and merges those pending edits into reads. Add, MarkAsChanged and Delete only
' move roadmaps between three pending sets. The save methods turn those sets into row updates,
' removals and inserts. Reads project stored rows into Roadmap objects and then fill in display
' data (parent name, type icon, state, category, group, customer) with one batched query per
' lookup. Pending sets persist across calls until ClearChanges runs, which the parameterless
' SaveChanges does only after the context has saved.
Imports Lorvator.DataModels
Imports Models.Roadmaps


Namespace Roadmaps

    <RepositoryComponent>
    Public Class RoadmapsRepository
        Implements IRoadmapsRepository, IDataComponent


        ' --- Fields --------------------------------------------------------------------------------------------------

        Private _contextFactory As Func(Of HumanResources.Entities)
        ''' <summary>
        ''' Roadmaps to insert on the next save. They are held as objects, so edits made after Add
        ''' are still written, since the insert reads their values only at save time.
        ''' </summary>
        Private _new As HashSet(Of Roadmap)
        ''' <summary>
        ''' Already stored roadmaps whose current values overwrite their rows on save; never holds a
        ''' roadmap that is also in the new set, because MarkAsChanged skips those.
        ''' </summary>
        Private _changed As HashSet(Of Roadmap)
        ''' <summary>
        ''' Only ids are needed for deletion, because removal matches rows by RoadmapUID.
        ''' </summary>
        Private _deleted As HashSet(Of Guid)


        ' --- Constructor ---------------------------------------------------------------------------------------------

        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            ' Fails at construction rather than at the first save or read, where every path
            ' invokes the factory.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory

            _new = New HashSet(Of Roadmap)
            _changed = New HashSet(Of Roadmap)
            _deleted = New HashSet(Of Guid)
        End Sub


        ' --- Add ---------------------------------------------------------------------------------------------------

        Public Sub Add(roadmap As Roadmap) Implements IRoadmapsRepository.Add
            ' Adding the same roadmap twice is ignored by the Contains check, so its id is
            ' assigned at most once.
            If roadmap Is Nothing Then Return
            If Not _new.Contains(roadmap) Then
                ' The id is fixed here, not at insert, so the roadmap can be found by GetRoadmap
                ' and referenced by id before it is saved.
                If roadmap.Id = Guid.Empty Then roadmap.Id = Guid.NewGuid()
                _new.Add(roadmap)
            End If
        End Sub


        ' --- Mark As Changed ------------------------------------------------------------------------------------------

        Public Sub MarkAsChanged(roadmap As Roadmap) Implements IRoadmapsRepository.MarkAsChanged
            If roadmap Is Nothing Then Return
            ' A pending insert already writes the latest values, so tracking it as changed as well
            ' would make the update step look for a row that does not exist yet.
            If _new.Contains(roadmap) Then Return
            If Not _changed.Contains(roadmap) Then _changed.Add(roadmap)

        End Sub


        ' --- Delete ---------------------------------------------------------------------------------------------------

        Public Sub Delete(roadmap As Roadmap) Implements IRoadmapsRepository.Delete
            If roadmap Is Nothing Then Return
            ' A roadmap that was only pending insert is simply dropped and nothing reaches the
            ' database. Otherwise its id is queued for removal and any pending update is
            ' discarded, so the save does not edit a row it is about to remove.
            If Not _new.Remove(roadmap) Then
                _deleted.Add(roadmap.Id)
                _changed.Remove(roadmap)
            End If
        End Sub


        ' --- Save ----------------------------------------------------------------------------------------------------

        Public Sub SaveChanges() Implements IRoadmapsRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' The connection is opened explicitly before any of the queries below run.
                context.Database.Connection.Open()
                SaveChanges(context)
                ' Nothing is written until this call, so if it throws, ClearChanges is not reached
                ' and the pending sets stay intact for a retry.
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages changes on a caller's context without saving it or clearing the pending sets; the
        ''' caller must call context.SaveChanges and then ClearChanges. The order is updates, then
        ''' deletions, then inserts.
        ''' </summary>
        Public Sub SaveChanges(context As HumanResources.Entities)
            If _changed.Count > 0 Then SaveChangedRoadmaps(context)
            If _deleted.Count > 0 Then SaveDeletedRoadmaps(context)
            If _new.Count > 0 Then SaveNewRoadmaps(context)
        End Sub

        ''' <summary>
        ''' Lets this repository join a save shared with other data components through one entities
        ''' context.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        Private Sub SaveNewRoadmaps(context As HumanResources.Entities)
            ' The query is lazy: AddRange enumerates it, so each new row reflects the roadmap's
            ' values at that moment. The RoadmapUID fallback only applies if an id was reset to
            ' empty after Add; the generated value is not copied back to the roadmap.
            Dim items = From roadmap In _new Select New HumanResources.Roadmaps With {
                .Bezeichnung = roadmap.Name,
                .Ende = roadmap.Until,
                .Farbe = roadmap.Color,
                .GruppeUID = roadmap.Groupable_GroupId,
                .KategorieUID = roadmap.Groupable_CategoryId,
                .KundeUID = roadmap.CustomerId,
                .Kürzel = roadmap.Shortname,
                .Notiz = roadmap.Note,
                .ParentUID = roadmap.ParentId,
                .RoadmapUID = If(roadmap.Id = Guid.Empty, Guid.NewGuid(), roadmap.Id),
                .RootUID = roadmap.RootId,
                .SortId = roadmap.SortId,
                .Start = roadmap.From,
                .StatusUID = roadmap.Groupable_StateId,
                .TypUID = roadmap.TypeId
                }
            context.RoadmapsSet.AddRange(items)
        End Sub

        Private Sub SaveChangedRoadmaps(context As HumanResources.Entities)
            Dim changedIds = From id In _changed Select id.Id
            ' All changed rows are loaded in one query keyed by RoadmapUID, instead of one lookup
            ' per roadmap.
            Dim changedRows = context.RoadmapsSet.Where(Function(s) changedIds.Contains(s.RoadmapUID)).ToDictionary(Function(k) k.RoadmapUID, Function(v) v)
            Dim row As HumanResources.Roadmaps = Nothing
            For Each roadmap As Roadmap In _changed
                ' A changed roadmap whose row no longer exists is skipped silently; it is not
                ' inserted.
                If changedRows.TryGetValue(roadmap.Id, row) Then
                    ' The tracked row is modified in place, so the context's change tracking turns
                    ' these assignments into updates when the context is saved. RoadmapUID itself
                    ' is never rewritten.
                    With row
                        .Bezeichnung = roadmap.Name
                        .Ende = roadmap.Until
                        .Farbe = roadmap.Color
                        .GruppeUID = roadmap.Groupable_GroupId
                        .KategorieUID = roadmap.Groupable_CategoryId
                        .KundeUID = roadmap.CustomerId
                        .Kürzel = roadmap.Shortname
                        .Notiz = roadmap.Note
                        .ParentUID = roadmap.ParentId
                        .RootUID = roadmap.RootId
                        .SortId = roadmap.SortId
                        .Start = roadmap.From
                        .StatusUID = roadmap.Groupable_StateId
                        .TypUID = roadmap.TypeId
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedRoadmaps(context As HumanResources.Entities)
            ' Ids with no matching row match nothing and are ignored.
            context.RoadmapsSet.RemoveRange(context.RoadmapsSet.Where(Function(s) _deleted.Contains(s.RoadmapUID)))
        End Sub


        ' --- Get (Single) -------------------------------------------------------------------------------------------

        Public Function GetRoadmap(id As Guid) As Roadmap Implements IRoadmapsRepository.GetRoadmap
            ' Pending roadmaps are searched first, so an unsaved edit wins over the stored row.
            ' The database is queried only when none matches and the id is not pending deletion,
            ' and Nothing is returned otherwise.
            Dim result = _new.Union(_changed).FirstOrDefault(Function(s) s.Id = id)
            ' A pending deletion hides the stored row even though it has not been removed from the
            ' database yet.
            If result Is Nothing AndAlso Not _deleted.Contains(id) Then
                Using context = _contextFactory.Invoke()
                    result = GetRoadmaps(context, Function(s) s.Id = id).FirstOrDefault()
                End Using
            End If
            Return result
        End Function


        ' --- Get (List) -------------------------------------------------------------------------------------------

        Public Function GetRoadmaps(intervalStart As Date, intervalEnd As Date) As IList(Of Roadmap) Implements IRoadmapsRepository.GetRoadmaps
            Dim result As IList(Of Roadmap)
            Using context = _contextFactory.Invoke()
                ' Keeps only roadmaps lying wholly inside the interval, with a missing bound
                ' counting as open. Example: for an interval from day 10 to day 20, a roadmap from
                ' day 12 to day 18 or from day 12 with no end is kept, but one from day 12 to day
                ' 25 is dropped because its end is past day 20.
                Dim intervalQuery As Expressions.Expression(Of Func(Of Roadmap, Boolean)) = Function(s) (s.From Is Nothing OrElse s.From.Value >= intervalStart) AndAlso (s.Until Is Nothing OrElse s.Until.Value <= intervalEnd)
                Dim changedIds = _changed.Select(Function(s) s.Id)
                ' Stored rows that are changed or pending deletion are left out, so the pending
                ' copy replaces the stored one and deleted roadmaps disappear before they are
                ' saved.
                Dim stateQuery As Expressions.Expression(Of Func(Of Roadmap, Boolean)) = Function(s) Not changedIds.Contains(s.Id) AndAlso Not _deleted.Contains(s.Id)
                Dim contextResult = GetRoadmaps(context, ExpressionExtensions.[AndAlso](intervalQuery, stateQuery))
                ' Pending roadmaps are filtered in memory with the same interval expression; they
                ' are returned as held and do not go through FillRoadmapData.
                Dim changedAndNew = _new.Union(_changed).AsQueryable().Where(intervalQuery)
                result = contextResult.Union(changedAndNew).ToList()
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The filter is applied after the projection, so callers write it against Roadmap
        ''' properties and it is composed into the database query. Display data is then filled for
        ''' the loaded list.
        ''' </summary>
        Public Function GetRoadmaps(context As HumanResources.Entities, query As Expressions.Expression(Of Func(Of Roadmap, Boolean))) As IList(Of Roadmap)
            ' Roadmaps
            Dim result = context.RoadmapsSet.Select(Function(roadmap) New Roadmap With {
                .Id = roadmap.RoadmapUID,
                .ParentId = roadmap.ParentUID,
                .RootId = roadmap.RootUID,
                .Name = roadmap.Bezeichnung,
                .Shortname = roadmap.Kürzel,
                .SortId = roadmap.SortId,
                .Color = roadmap.Farbe,
                .From = roadmap.Start,
                .Until = roadmap.Ende,
                .Note = roadmap.Notiz,
                .TypeId = roadmap.TypUID,
                .Groupable_StateId = roadmap.StatusUID,
                .Groupable_CategoryId = roadmap.KategorieUID,
                .Groupable_GroupId = roadmap.GruppeUID,
                .CustomerId = roadmap.KundeUID
                }).Where(query).ToList()

            ' Additional information
            FillRoadmapData(context, result)
            Return result
        End Function


#Region "Get Additional Information"


        ''' <summary>
        ''' Collects the distinct foreign keys first, then runs one lookup query per kind. Each of
        ''' the six lookups runs even when its id set is empty.
        ''' </summary>
        Public Sub FillRoadmapData(context As HumanResources.Entities, roadmaps As IList(Of Roadmap))
            Dim ref = GetRoadmapReferences(roadmaps)

            FillParentRoadmapData(context, ref.ParentIds, ref.RoadmapsWithParents)
            FillTypeRoadmapData(context, ref.TypeIds, ref.RoadmapsWithTypes)
            FillStateRoadmapData(context, ref.StateIds, ref.RoadmapWithStates)
            FillCategoryRoadmapData(context, ref.CategoryIds, ref.RoadmapWithCategories)
            FillGroupRoadmapData(context, ref.GroupIds, ref.RoadmapWithGroups)
            FillCustomerRoadmapData(context, ref.CustomerIds, ref.RoadmapWithCustomers)
        End Sub

        ''' <summary>
        ''' A roadmap goes into a kind's list only if that key has a value, which is what lets each
        ''' Fill method below read .Value without checking for Nothing.
        ''' </summary>
        Private Function GetRoadmapReferences(roadmaps As IList(Of Roadmap)) As RoadmapReferences
            Dim result = New RoadmapReferences

            ' Duplicate ids collapse in the hash sets, while the lists keep every roadmap. For
            ' example, three roadmaps sharing one customer give one customer id and three list
            ' entries.
            For Each roadmap In roadmaps

                If roadmap.ParentId.HasValue Then
                    result.ParentIds.Add(roadmap.ParentId.Value)
                    result.RoadmapsWithParents.Add(roadmap)
                End If

                If roadmap.TypeId.HasValue Then
                    result.TypeIds.Add(roadmap.TypeId.Value)
                    result.RoadmapsWithTypes.Add(roadmap)
                End If

                If roadmap.Groupable_StateId.HasValue Then
                    result.StateIds.Add(roadmap.Groupable_StateId.Value)
                    result.RoadmapWithStates.Add(roadmap)
                End If

                If roadmap.Groupable_CategoryId.HasValue Then
                    result.CategoryIds.Add(roadmap.Groupable_CategoryId.Value)
                    result.RoadmapWithCategories.Add(roadmap)
                End If

                If roadmap.Groupable_GroupId.HasValue Then
                    result.GroupIds.Add(roadmap.Groupable_GroupId.Value)
                    result.RoadmapWithGroups.Add(roadmap)
                End If

                If roadmap.CustomerId.HasValue Then
                    result.CustomerIds.Add(roadmap.CustomerId.Value)
                    result.RoadmapWithCustomers.Add(roadmap)
                End If

            Next
            Return result
        End Function

        Private Sub FillParentRoadmapData(context As HumanResources.Entities, parentIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            ' Parent names are read from the same roadmap table, keyed by RoadmapUID.
            Dim parents = context.RoadmapsSet.Where(Function(roadmap) parentIds.Contains(roadmap.RoadmapUID)).Select(Function(roadmap) New With {
                .Id = roadmap.RoadmapUID,
                .Name = roadmap.Bezeichnung
                }).ToDictionary(Function(k) k.Id, Function(v) v.Name)
            Dim parentName As String = Nothing
            For Each roadmap In roadmaps
                ' A parent that is not found leaves ParentName unchanged rather than clearing it.
                If parents.TryGetValue(roadmap.ParentId.Value, parentName) Then
                    roadmap.ParentName = parentName
                End If
            Next
        End Sub

        Private Sub FillTypeRoadmapData(context As HumanResources.Entities, typeIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            ' The inner join drops types without a matching symbol row, so such roadmaps keep
            ' their current TypeIcon.
            Dim types = (From type In context.TypenSet
                         Join symbol In context.SymboleSet On type.SymbolUID Equals symbol.SymbolUID
                         Where typeIds.Contains(type.TypUID)
                         Select type, symbol) _
                         .Select(Function(v) New With {
                             .Id = v.type.TypUID,
                             .Icon = v.symbol.SymbolMittel
                         }).ToDictionary(Function(k) k.Id, Function(v) v.Icon)
            Dim typeIcon As Byte() = Nothing
            For Each roadmap In roadmaps
                If types.TryGetValue(roadmap.TypeId.Value, typeIcon) Then
                    roadmap.TypeIcon = typeIcon
                End If
            Next
        End Sub

        Private Sub FillStateRoadmapData(context As HumanResources.Entities, stateIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            ' The inner join drops states without a matching symbol row, leaving those roadmaps'
            ' state fields untouched. States take SymbolKlein, while types take SymbolMittel.
            Dim states As Dictionary(Of Guid, NameColorData) =
           (From state In context.StatuswerteSet
            Join symbol In context.SymboleSet On state.SymbolUID Equals symbol.SymbolUID
            Where stateIds.Contains(state.StatusUID)
            Select state, symbol) _
            .Select(Function(v) New NameColorData With {
                .Id = v.state.StatusUID,
                .Color = v.state.Farbe,
                .Icon = v.symbol.SymbolKlein,
                .Name = v.state.Bezeichnung,
                .SortId = v.state.SortId
            }).ToDictionary(Function(k) k.Id, Function(v) v)
            Dim stateData As NameColorData = Nothing
            For Each roadmap In roadmaps
                If states.TryGetValue(roadmap.Groupable_StateId.Value, stateData) Then
                    roadmap.Groupable_StateName = stateData.Name
                    roadmap.Groupable_StateColor = stateData.Color
                    roadmap.Groupable_StateIcon = stateData.Icon
                    roadmap.Groupable_StateSort = stateData.SortId
                End If
            Next
        End Sub

        Private Sub FillCategoryRoadmapData(context As HumanResources.Entities, categoryIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            ' Categories have no symbol join, so Icon stays unset here and Shortname is filled
            ' instead.
            Dim categories As Dictionary(Of Guid, NameColorData) =
           (From category In context.KategorienSet
            Where categoryIds.Contains(category.KategorieUID)
            Select category) _
            .Select(Function(v) New NameColorData With {
                .Name = v.Bezeichnung,
                .Id = v.KategorieUID,
                .Color = v.Farbe,
                .Shortname = v.Kürzel,
                .SortId = v.SortId
            }).ToDictionary(Function(k) k.Id, Function(v) v)
            Dim categoryData As NameColorData = Nothing
            For Each roadmap In roadmaps
                If categories.TryGetValue(roadmap.Groupable_CategoryId.Value, categoryData) Then
                    roadmap.Groupable_CategoryName = categoryData.Name
                    roadmap.Groupable_CategoryColor = categoryData.Color
                    roadmap.CategoryShortname = categoryData.Shortname
                    roadmap.Groupable_CategorySortId = categoryData.SortId
                End If
            Next
        End Sub

        Private Sub FillGroupRoadmapData(context As HumanResources.Entities, groupIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            ' Same shape as the category lookup; Icon stays unset.
            Dim groups As Dictionary(Of Guid, NameColorData) =
           (From group In context.GruppenSet
            Where groupIds.Contains(group.GruppeUID)
            Select group) _
            .Select(Function(v) New NameColorData With {
                .Name = v.Bezeichnung,
                .Color = v.Farbe,
                .Id = v.GruppeUID,
                .Shortname = v.Kürzel,
                .SortId = v.SortId
            }).ToDictionary(Function(k) k.Id, Function(v) v)
            Dim groupData As NameColorData = Nothing
            For Each roadmap In roadmaps
                If groups.TryGetValue(roadmap.Groupable_GroupId.Value, groupData) Then
                    roadmap.Groupable_GroupName = groupData.Name
                    roadmap.Groupable_GroupColor = groupData.Color
                    roadmap.GroupShortname = groupData.Shortname
                    roadmap.Groupable_GroupSortId = groupData.SortId
                End If
            Next
        End Sub

        Private Sub FillCustomerRoadmapData(context As HumanResources.Entities, customerIds As IEnumerable(Of Guid), roadmaps As IEnumerable(Of Roadmap))
            Dim customers = (From customer In context.KundenSet Where customerIds.Contains(customer.KundeUID)).Select(Function(v) New With {
                .Id = v.KundeUID,
                .Name = v.Bezeichnung
            }).ToDictionary(Function(k) k.Id, Function(v) v.Name)
            Dim customerName As String = Nothing
            For Each roadmap In roadmaps
                If customers.TryGetValue(roadmap.CustomerId.Value, customerName) Then
                    roadmap.CustomerName = customerName
                End If
            Next
        End Sub

        ''' <summary>
        ''' Shared helper for other code that needs only the name and color of given roadmaps. Ids
        ''' without a row are simply absent from the returned dictionary.
        ''' </summary>
        Public Shared Function GetRoadmapData(context As HumanResources.Entities, roadmapIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, RoadmapData)
            Return context.RoadmapsSet _
                .Where(Function(roadmap) roadmapIds.Contains(roadmap.RoadmapUID)) _
                .Select(Function(roadmap) New RoadmapData With {
                    .Id = roadmap.RoadmapUID,
                    .Name = roadmap.Bezeichnung,
                    .Color = roadmap.Farbe
                    }).ToDictionary(Function(k) k.Id, Function(v) v)
        End Function

#End Region


#Region "Sub Types"

        Private Class RoadmapReferences ' To prevent multiple roundtrips if there are multiple roadmaps with the same metadata

            Public Property ParentIds As New HashSet(Of Guid) ' To prevent multiple roundtrips if there are multiple roadmaps with the same metadata
            Public Property TypeIds As New HashSet(Of Guid) ' To prevent multiple roundtrips if there are multiple roadmaps with the same metadata
            Public Property StateIds As New HashSet(Of Guid) ' To prevent multiple roundtrips if there are multiple roadmaps with the same data
            Public Property CategoryIds As New HashSet(Of Guid) ' To prevent multiple roundtrips if there are multiple roadmaps with the same metadata
            Public Property GroupIds As New HashSet(Of Guid) ' To prevent multiple roundtrips if there are multiple roadmaps with the same metadata
            Public Property CustomerIds As New HashSet(Of Guid) ' Lookup to prevent multiple roundtrips if there are multiple roadmaps with the same customer

            ''' <summary>
            ''' These lists pair with the id sets above: after one query per set, each list tells
            ''' which roadmaps receive that kind of result.
            ''' </summary>
            Public Property RoadmapsWithParents As New List(Of Roadmap)
            Public Property RoadmapsWithTypes As New List(Of Roadmap)
            Public Property RoadmapWithStates As New List(Of Roadmap)
            Public Property RoadmapWithCategories As New List(Of Roadmap)
            Public Property RoadmapWithGroups As New List(Of Roadmap)
            Public Property RoadmapWithCustomers As New List(Of Roadmap)
        End Class

        ''' <summary>
        ''' One shape reused by the state, category and group lookups, each filling only the members
        ''' it needs. State leaves Shortname unset, and category and group leave Icon unset.
        ''' </summary>
        Private Class NameColorData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Shortname As String
            Public Property Color As Integer
            Public Property SortId As Integer
            Public Property Icon As Byte()
        End Class

        ''' <summary>
        ''' Public because GetRoadmapData is shared and returns it to other callers.
        ''' </summary>
        Public Class RoadmapData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

#End Region

    End Class


End Namespace
