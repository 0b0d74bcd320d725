' Keeps pending additions, edits and deletions of seating plans in memory and merges them into
' every read, so callers see their own unsaved work. Reads open a short-lived read-only context
' from the factory, join each stored plan to its creator's employment and employee rows, project
' it into a SeatingPlan and then fill room and business details with a second query. Writes happen
' only when SaveChanges is handed a context: edits are copied onto loaded rows, deletions are
' removed and new plans added, and committing is left to whoever owns that context. Saving does
' not empty the pending sets, so ClearChanges is expected after a successful commit.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Rooms


Namespace Rooms


  ''' <summary>
  ''' Repository class that handles <see cref="SeatingPlan"/> objects.
  ''' </summary>
  <RepositoryComponent> _
  Public Class SeatingPlansRepository : Implements ISeatingPlansRepository, IDataComponent


#Region "Fields"

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Plans edited since loading; membership uses SeatingPlan's own equality, and by the rules in
    ''' Delete and MarkAsChanged this set never shares a plan with _newPlans or an id with
    ''' _deletedPlans.
    ''' </summary>
    Private _changedPlans As New HashSet(Of SeatingPlan)
    ''' <summary>
    ''' Deletions are tracked by id only, because saving needs just the key to find the stored row.
    ''' </summary>
    Private _deletedPlans As New HashSet(Of Guid)
    Private _newPlans As New HashSet(Of SeatingPlan)


#End Region ' Fields


#Region "Constructor"

    ''' <summary>
    ''' The factory is called once per read, so each query gets its own context that is disposed
    ''' straight after.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory

    End Sub

#End Region ' Constructor


#Region "Methods"

    Public Sub Add(plan As SeatingPlan) Implements ISeatingPlansRepository.Add
      If plan Is Nothing Then Return
      _newPlans.Add(plan)

    End Sub


    Public Sub Delete(plan As SeatingPlan) Implements ISeatingPlansRepository.Delete
      If plan Is Nothing Then Return
      If _deletedPlans.Contains(plan.Id) Then Return

      ' A plan that was added and never saved has no stored row, so removing it from the pending
      ' inserts is enough and nothing is queued for deletion.
      If _newPlans.Contains(plan) Then
        _newPlans.Remove(plan)
      Else
        _deletedPlans.Add(plan.Id)
      End If

      ' Dropped from the edits so SaveChangedPlans never writes to a row that is about to be
      ' removed.
      _changedPlans.Remove(plan)

    End Sub


    Public Sub MarkAsChanged(plan As SeatingPlan) Implements ISeatingPlansRepository.MarkAsChanged
      If plan Is Nothing Then Return
      ' A pending new plan is inserted from its current property values, so edits to it need no
      ' separate tracking.
      If _newPlans.Contains(plan) Then Return
      ' A deleted plan stays deleted and is not listed again as changed.
      If _deletedPlans.Contains(plan.Id) Then Return

      _changedPlans.Add(plan)

    End Sub


    Public Function GetPlans(ids As IEnumerable(Of Guid)) As IList(Of SeatingPlan) Implements ISeatingPlansRepository.GetPlans
      ' An empty or missing id list gives an empty result without touching the store.
      If ids Is Nothing OrElse ids.Count = 0 Then Return {}

      ' Ids whose stored rows must be hidden: edited plans are returned from memory instead, and
      ' deleted ones not at all.
      Dim changedAndDeleted = _changedPlans.Select(Function(x) x.Id).Union(_deletedPlans)
      Dim plans = GetPlans(Function(x) ids.Contains(x.TischplanUID) AndAlso
                                    Not changedAndDeleted.Contains(x.TischplanUID))
      ' Pending copies are appended after the stored rows, so a plan with id A that was edited
      ' appears once, as the in-memory version.
      plans.AddRange(_changedPlans.Where(Function(x) ids.Contains(x.Id)))
      plans.AddRange(_newPlans.Where(Function(x) ids.Contains(x.Id)))

      Return plans

    End Function


    Public Function GetRoomPlans(roomId As Guid) As IList(Of SeatingPlan) Implements ISeatingPlansRepository.GetRoomPlans
      Dim changedAndDeleted = _changedPlans.Select(Function(x) x.Id).Union(_deletedPlans)
      ' Stored plans with no room count for every room; for example, asking for room R returns
      ' templates in R and templates with no RaumUID. Only stored rows are limited to the Template
      ' type, while pending new and changed plans below are filtered by room alone.
      Dim plans = GetPlans(Function(x) (x.RaumUID Is Nothing OrElse
                                        x.RaumUID.Value = roomId) AndAlso
                                        Not changedAndDeleted.Contains(x.TischplanUID) AndAlso
                                        x.Typ = HumanResourcesEnums.Rooms.SeatingPlanTypes.Template)
      plans.AddRange(_newPlans.Where(Function(x) x.RoomId Is Nothing OrElse x.RoomId.Value = roomId))
      plans.AddRange(_changedPlans.Where(Function(x) x.RoomId Is Nothing OrElse x.RoomId.Value = roomId))

      Return plans

    End Function


    Public Function GetRoomPlans(roomIds As IEnumerable(Of Guid)) As IList(Of SeatingPlan) Implements ISeatingPlansRepository.GetRoomPlans
      ' Same merge as the single-room overload, but for a set of rooms; an empty set returns an
      ' empty result at once.
      If roomIds Is Nothing OrElse roomIds.Count = 0 Then Return {}

      Dim changedAndDeleted = _changedPlans.Select(Function(x) x.Id).Union(_deletedPlans)
      Dim plans = GetPlans(Function(x) (x.RaumUID Is Nothing OrElse
                                        roomIds.Contains(x.RaumUID.Value)) AndAlso
                                        Not changedAndDeleted.Contains(x.TischplanUID) AndAlso
                                        x.Typ = HumanResourcesEnums.Rooms.SeatingPlanTypes.Template)
      plans.AddRange(_newPlans.Where(Function(x) x.RoomId Is Nothing OrElse roomIds.Contains(x.RoomId.Value)))
      plans.AddRange(_changedPlans.Where(Function(x) x.RoomId Is Nothing OrElse roomIds.Contains(x.RoomId.Value)))

      Return plans

    End Function


    Private Function GetPlans(query As Expressions.Expression(Of Func(Of Tischpläne, Boolean))) As List(Of SeatingPlan)
      ' The list is fully built and enriched before the Using block ends, because the context is
      ' disposed on leaving it.
      Using context As Entities = _contextFactory()
        context.SetAsReadOnly()

        Return GetRoomPlans(context, query)

      End Using

    End Function


    Private Function GetRoomPlans(context As Entities,
                                  query As Expressions.Expression(Of Func(Of Tischpläne, Boolean))) As List(Of SeatingPlan)
      ' Both joins are inner joins, so a stored plan whose creator has no matching employment row,
      ' or whose employment has no matching employee row, is left out; several matching employee
      ' rows would yield the plan once per row.
      Dim tables = context.TischpläneSet.Where(query) _
                          .Join(context.ADR_BeschäftigungenSet,
                                Function(plan) plan.ErstellerUID, Function(employment) employment.BeschäftigungUID,
                                Function(plan, employment) New With {.plan = plan,
                                                                     .employment = employment}) _
                          .Join(context.ADRSet,
                                Function(x) x.employment.MitarbeiterUID, Function(employee) employee.MitarbeiterUID,
                                Function(x, employee) New SeatingPlan With {.Color = x.plan.Farbe,
                                                                            .CreatedAt = x.plan.ErstelltAm,
                                                                            .CreatorUID = x.plan.ErstellerUID,
                                                                            .DiagramData = x.plan.Tischdiagramm,
                                                                            .Id = x.plan.TischplanUID,
                                                                            .Name = x.plan.Bezeichnung,
                                                                            .NoteExternal = x.plan.Hinweis,
                                                                            .NoteInternal = x.plan.Notiz,
                                                                            .RoomId = x.plan.RaumUID,
                                                                            .Shortname = x.plan.Kürzel,
                                                                            .SortId = x.plan.SortId,
                                                                            .Type = CType(x.plan.Typ, HumanResourcesEnums.Rooms.SeatingPlanTypes)})

      ' Only these stored plans get room details; pending plans appended by the callers keep
      ' whatever room fields they already hold.
      Dim result = tables.ToList
      SetAdditionalInformation(context, result)

      Return result

    End Function

    ''' <summary>
    ''' Splits plans by whether they have a room, so the room query only asks for the ids actually
    ''' needed.
    ''' </summary>
    Private Shared Sub SetAdditionalInformation(context As Entities, plans As IEnumerable(Of SeatingPlan))
      Dim roomIds As New HashSet(Of Guid)
      Dim filteredPlans As New List(Of SeatingPlan)

      For Each plan In plans
        If plan.RoomId.HasValue Then
          roomIds.Add(plan.RoomId.Value)
          filteredPlans.Add(plan)
        Else
          ' Minus one marks a plan with no room, in place of a real room colour.
          plan.RoomColor = -1
        End If
      Next plan

      SetRoomInfo(context, roomIds, filteredPlans)

    End Sub

    Private Shared Sub SetRoomInfo(context As Entities,
                                   roomIds As IEnumerable(Of Guid),
                                   plans As List(Of SeatingPlan))
      ' Nothing to enrich, so the room query is skipped.
      If plans Is Nothing OrElse plans.Count = 0 Then Return

      ' Rooms are inner-joined to their businesses, so a room with no matching business row does
      ' not appear in the dictionary; ToDictionary throws if one room id comes back more than
      ' once.
      Dim rooms = context.RäumeSet.Join(context.FST_BetriebeSet,
                                        Function(room) room.BetriebUID, Function(business) business.BetriebUID,
                                        Function(room, business) New With {.room = room,
                                                                           .business = business}) _
                                    .Where(Function(x) roomIds.Contains(x.room.RaumUID)) _
                                    .Select(Function(x) New With {.RaumUID = x.room.RaumUID,
                                                                  .Bezeichnung = x.room.Bezeichnung,
                                                                  .SortId = x.room.SortId,
                                                                  .Farbe = x.room.Farbe,
                                                                  .BetriebUID = x.room.BetriebUID,
                                                                  .Betriebfarbe = x.business.Farbe,
                                                                  .Betriebname = x.business.Bezeichnung}) _
                                    .ToDictionary(Function(x) x.RaumUID,
                                                  Function(x) x)

      For Each plan In plans
        ' Item throws KeyNotFoundException if the plan's room was not returned by the query above.
        Dim room = rooms.Item(plan.RoomId.Value)

        plan.RoomColor = room.Farbe
        plan.RoomName = room.Bezeichnung
        plan.RoomSortId = room.SortId

        ' Business colour and name are only filled when the room names a business; otherwise those
        ' plan properties keep their earlier values.
        If room.BetriebUID <> Guid.Empty Then
          plan.RoomBusinessColor = room.Betriebfarbe
          plan.RoomBusinessName = room.Betriebname
        End If
      Next plan

    End Sub


    ''' <summary>
    ''' Discards every pending insert, edit and deletion without touching the store.
    ''' </summary>
    Public Sub ClearChanges() Implements ISeatingPlansRepository.ClearChanges, IRepository.ClearChanges
      _changedPlans.Clear()
      _deletedPlans.Clear()
      _newPlans.Clear()

    End Sub


    ''' <summary>
    ''' Pending changes are written only by the overloads below that receive a context.
    ''' </summary>
    Public Sub SaveChanges() Implements IRepository.SaveChanges
    End Sub


    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
      ' Works on the caller's shared context, so these changes are committed together with those
      ' of other components using it.
      SaveChanges(context.EntitiesContext)

    End Sub


    ''' <summary>
    ''' Only stages changes on the given context; nothing here calls its save, and the pending sets
    ''' stay filled until ClearChanges. Each step is skipped when its set is empty, avoiding a
    ''' needless query.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedPlans.Count > 0 Then SaveChangedPlans(context)
      If _deletedPlans.Count > 0 Then SaveDeletedPlans(context)
      If _newPlans.Count > 0 Then SaveNewPlans(context)

    End Sub

    Private Sub SaveChangedPlans(context As Entities)
      Dim changedPlanIds = _changedPlans.Select(Function(x) x.Id)
      ' Loads all edited rows in one query, keyed by id for the lookups below.
      Dim changedModels = context.TischpläneSet.Where(Function(x) changedPlanIds.Contains(x.TischplanUID)) _
                                               .ToDictionary(Function(x) x.TischplanUID,
                                                             Function(x) x)
      Dim changedModel As Tischpläne = Nothing

      For Each plan In _changedPlans
        ' An edited plan whose row no longer exists is skipped without error. Id, creator and
        ' creation time are never copied, so they keep their stored values.
        If changedModels.TryGetValue(plan.Id, changedModel) Then
          changedModel.Bezeichnung = plan.Name
          changedModel.Farbe = plan.Color
          changedModel.Hinweis = plan.NoteExternal
          changedModel.Kürzel = plan.Shortname
          changedModel.Notiz = plan.NoteInternal
          changedModel.RaumUID = plan.RoomId
          changedModel.SortId = plan.SortId
          changedModel.Tischdiagramm = plan.DiagramData
          changedModel.Typ = plan.Type
        End If
      Next plan

    End Sub


    Private Sub SaveDeletedPlans(context As Entities)
      ' Rows must be loaded before RemoveRange can mark them; ids with no stored row are simply
      ' not found.
      Dim deletedModels = context.TischpläneSet.Where(Function(x) _deletedPlans.Contains(x.TischplanUID)).ToList
      context.TischpläneSet.RemoveRange(deletedModels)

    End Sub


    Private Sub SaveNewPlans(context As Entities)
      ' The plan's own Id becomes the row key, so a plan keeps the same id after it has been
      ' saved. The query is lazy and is enumerated by AddRange.
      Dim plans = _newPlans.Select(Function(plan) New Tischpläne With {.Bezeichnung = plan.Name,
                                                                       .ErstellerUID = plan.CreatorUID,
                                                                       .ErstelltAm = plan.CreatedAt,
                                                                       .Farbe = plan.Color,
                                                                       .Hinweis = plan.NoteExternal,
                                                                       .Kürzel = plan.Shortname,
                                                                       .Notiz = plan.NoteInternal,
                                                                       .RaumUID = plan.RoomId,
                                                                       .SortId = plan.SortId,
                                                                       .Tischdiagramm = plan.DiagramData,
                                                                       .TischplanUID = plan.Id,
                                                                       .Typ = plan.Type})

      context.TischpläneSet.AddRange(plans)

    End Sub

#End Region ' Methods


  End Class

End Namespace
