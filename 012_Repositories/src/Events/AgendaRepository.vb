' Keeps agenda items (tops) in memory as pending new, changed and deleted sets, and merges those
' sets over the stored rows whenever tops are read. Add, MarkAsChanged and Delete only edit the
' sets; reads check the pending sets before the database. SaveChanges then writes updates,
' removals and inserts onto a context the caller supplies, and ClearChanges empties the sets once
' the caller is finished.
Imports Models.Events

Namespace Events
  Public Class AgendaRepository
    Implements IAgendaRepository

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <summary>
    ''' Set membership relies on AgendaTop's equality, while deletions are tracked by id so they
    ''' also cover tops that were never loaded into memory.
    ''' </summary>
    Private _changedTops As New HashSet(Of AgendaTop)
    Private _deletedTops As New HashSet(Of Guid)
    Private _newTops As New HashSet(Of AgendaTop)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      Me._contextFactory = contextFactory
    End Sub

    Public Sub Add(item As AgendaTop) Implements IAgendaRepository.Add
      If item IsNot Nothing AndAlso Not _newTops.Contains(item) Then
        _newTops.Add(item)
      End If
    End Sub

    ''' <summary>
    ''' Deleting a top that was only added cancels the add outright, so nothing reaches the
    ''' database; a stored top is instead recorded by id for removal.
    ''' </summary>
    Public Sub Delete(item As AgendaTop) Implements IAgendaRepository.Delete
      If item IsNot Nothing Then
        If _newTops.Contains(item) Then
          _newTops.Remove(item)
        Else
          _deletedTops.Add(item.AgendaTopUID)
        End If
        ' The top is dropped from the changed set, so a deleted top is never written back as an
        ' update.
        _changedTops.Remove(item)
      End If
    End Sub

    Public Sub MarkAsChanged(item As AgendaTop) Implements IAgendaRepository.MarkAsChanged
      If item IsNot Nothing AndAlso Not _changedTops.Contains(item) Then
        _changedTops.Add(item)
      End If
    End Sub

    ''' <summary>
    ''' Lookup order is pending changes, then new tops, then the database, so an edited in-memory
    ''' copy takes precedence over the stored row; a deleted id returns Nothing.
    ''' </summary>
    Public Function GetTop(id As Guid) As AgendaTop Implements IAgendaRepository.GetTop
      Dim top = _changedTops.FirstOrDefault(Function(x) x.AgendaTopUID = id)

      If top Is Nothing Then top = _newTops.FirstOrDefault(Function(x) x.AgendaTopUID = id)

      If top Is Nothing AndAlso Not _deletedTops.Contains(id) Then
        Using context = _contextFactory.Invoke
          top = GetTops(context).FirstOrDefault(Function(x) x.AgendaTopUID = id)
        End Using
      End If

      Return top
    End Function

    Public Function GetEventTops(eventId As Guid) As IList(Of AgendaTop) Implements IAgendaRepository.GetEventTops
      Using context = _contextFactory.Invoke
        Return GetEventTops(context, eventId)
      End Using
    End Function

    ''' <summary>
    ''' Example: stored A and B belong to event E, A is marked changed, B is deleted and C is new
    ''' for E, so the result is the pending A followed by C.
    ''' </summary>
    Public Function GetEventTops(context As Lorvator.DataModels.HumanResources.Entities, eventId As Guid) As IList(Of AgendaTop)
      ' Changed ids are excluded from the database read as well, so the pending copies added below
      ' replace those rows rather than duplicating them.
      Dim deletedTopIds = (From x In _changedTops Select x.AgendaTopUID).Union(_deletedTops)
      Dim result = (From x In GetTops(context)
                   Where Not deletedTopIds.Contains(x.AgendaTopUID) AndAlso x.EventUID = eventId).ToList
      result.AddRange((From x In _changedTops.Union(_newTops)
                       Where Not _deletedTops.Contains(x.AgendaTopUID) AndAlso x.EventUID = eventId))
      Return result
    End Function

    ''' <summary>
    ''' The projection stays an IQueryable, so callers' filters still run against the context before
    ''' it is disposed.
    ''' </summary>
    Private Function GetTops(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of AgendaTop)
      Return From x In context.AgendenSet
             Select New AgendaTop With {
                .AgendaTopUID = x.AgendaUID,
                .Color = x.Farbe,
                .CreatedAt = x.ErstelltAm,
                .CreatorUID = x.ErstelltVon,
                .End = x.Ende,
                .EventUID = x.EventUID,
                .Id = x.TOP,
                .Name = x.Bezeichnung,
                .Note = x.Bemerkung,
                .ParentTopUID = x.ParentAgendaUID,
                .Shortname = x.Kürzel,
                .SortId = x.SortId,
                .Start = x.Start,
                .Text = x.Text
                }
    End Function

    Public Sub ClearChanges() Implements IAgendaRepository.ClearChanges
      _changedTops.Clear()
      _deletedTops.Clear()
      _newTops.Clear()
    End Sub

    ''' <summary>
    ''' The changes are only staged on the given context; this method does not call SaveChanges on
    ''' it and does not clear the pending sets.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
      If _changedTops.Count > 0 Then SaveChangedTops(context)
      If _deletedTops.Count > 0 Then SaveDeletedTops(context)
      If _newTops.Count > 0 Then SaveNewTops(context)
    End Sub

    Private Sub SaveChangedTops(context As Lorvator.DataModels.HumanResources.Entities)
      Dim topIDs = From x In _changedTops Select x.AgendaTopUID
      ' Every matching row is loaded in a single query and keyed by id; a changed top whose row no
      ' longer exists is skipped silently.
      Dim changes = (From x In context.AgendenSet
                     Where topIDs.Contains(x.AgendaUID)).ToDictionary(Function(x) x.AgendaUID, Function(x) x)
      Dim change As Lorvator.DataModels.HumanResources.Agenden = Nothing
      For Each top In _changedTops
        If changes.TryGetValue(top.AgendaTopUID, change) Then
          change.Bemerkung = top.Note
          change.Bezeichnung = top.Name
          change.Ende = top.End
          change.ErstelltAm = top.CreatedAt
          change.ErstelltVon = top.CreatorUID
          change.EventUID = top.EventUID
          change.Farbe = top.Color
          change.Kürzel = top.Shortname
          change.ParentAgendaUID = top.ParentTopUID
          change.SortId = top.SortId
          change.Start = top.Start
          change.Text = top.Text
          change.TOP = top.Id
        End If
      Next
    End Sub

    Private Sub SaveDeletedTops(context As Lorvator.DataModels.HumanResources.Entities)
      ' The matching rows are loaded before removal, and ids that have no stored row are simply
      ' not found.
      context.AgendenSet.RemoveRange((From x In context.AgendenSet
                     Where _deletedTops.Contains(x.AgendaUID)).ToList)
    End Sub

    ''' <summary>
    ''' The query is lazy and is enumerated by AddRange, with every new row given a Status of 0.
    ''' </summary>
    Private Sub SaveNewTops(context As Lorvator.DataModels.HumanResources.Entities)
      Dim tops = From x In _newTops
                 Select New Lorvator.DataModels.HumanResources.Agenden With {
                      .AgendaUID = x.AgendaTopUID,
                      .Bemerkung = x.Note,
                      .Bezeichnung = x.Name,
                      .Ende = x.End,
                      .ErstelltAm = x.CreatedAt,
                      .ErstelltVon = x.CreatorUID,
                      .EventUID = x.EventUID,
                      .Farbe = x.Color,
                      .Kürzel = x.Shortname,
                      .ParentAgendaUID = x.ParentTopUID,
                      .SortId = x.SortId,
                      .Start = x.Start,
                      .Status = 0,
                      .Text = x.Text,
                      .TOP = x.Id
                 }
      context.AgendenSet.AddRange(tops)
    End Sub

  End Class

End Namespace
