' Holds additions, edits and deletions of customer project participants in memory and merges them
' with the stored rows until they are written together. Reads check the pending sets first, then
' query a fresh context from the factory. GetItems adds pending edits and additions to the query
' result and hides deleted ids. SaveChanges applies edits, then deletions, then additions to one
' context, and clears the pending sets only after the database save succeeds.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement
Imports Models.Repositories
Imports ViewModels.CustomerManagement

Namespace CustomerManagement
  Partial Public Class ProjectParticipantsRepository
    Implements IGenericRepository(Of CustomerProjectParticipant)

    ''' <summary>
    ''' Each read or save creates its own context and disposes it before returning, so no context or
    ''' tracked entity outlives a call.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)
    Private ReadOnly _changedParticipants As New HashSet(Of CustomerProjectParticipant)()
    ''' <summary>
    ''' Deletions are keyed by AssignmentUID, which matches ProjektbearbeiterUID on the stored row.
    ''' </summary>
    Private ReadOnly _deletedParticipants As New HashSet(Of Guid)()
    Private ReadOnly _newParticipants As New HashSet(Of CustomerProjectParticipant)()

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory
    End Sub

    Public Sub Add(item As CustomerProjectParticipant) Implements IGenericRepository(Of CustomerProjectParticipant).Add
      If item Is Nothing OrElse _newParticipants.Contains(item) Then Return
      _newParticipants.Add(item)
    End Sub

    Public Sub Delete(item As CustomerProjectParticipant) Implements IGenericRepository(Of CustomerProjectParticipant).Delete
      If item Is Nothing OrElse _deletedParticipants.Contains(item.AssignmentUID) Then Return
      ' An item still pending as new was never stored, so deleting it only cancels the addition.
      If _newParticipants.Contains(item) Then
        _newParticipants.Remove(item)
      Else
        _deletedParticipants.Add(item.AssignmentUID)
      End If
      ' Removing it from the changed set stops its edits from being written or returned after
      ' deletion.
      _changedParticipants.Remove(item)
    End Sub

    Public Sub MarkAsChanged(item As CustomerProjectParticipant) _
    Implements IGenericRepository(Of CustomerProjectParticipant).MarkAsChanged
      If item Is Nothing OrElse _changedParticipants.Contains(item) Then Return
      _changedParticipants.Add(item)
    End Sub

    Public Function GetItem(id As Guid) As CustomerProjectParticipant Implements IGenericRepository(Of CustomerProjectParticipant).GetItem
      Dim participant = _changedParticipants.FirstOrDefault(Function(x) x.AssignmentUID = id)
      If participant IsNot Nothing Then Return participant
      participant = _newParticipants.FirstOrDefault(Function(x) x.AssignmentUID = id)
      ' A deleted id reaches here with participant Nothing, so Nothing is returned instead of the
      ' stored row.
      If participant IsNot Nothing OrElse _deletedParticipants.Contains(id) Then Return participant
      Using context = _contextFactory.Invoke()
        Return GetParticipants(context).FirstOrDefault(Function(x) x.AssignmentUID = id)
      End Using
    End Function

    Public Function GetItems(query As IQuery(Of CustomerProjectParticipant)) _
    As IEnumerable(Of CustomerProjectParticipant) Implements IGenericRepository(Of CustomerProjectParticipant).GetItems
      If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
      Using context = _contextFactory.Invoke()
        ' With nothing pending, the stored rows alone answer the query; ToList runs it before the
        ' context is disposed.
        If _changedParticipants.Count = 0 AndAlso _deletedParticipants.Count = 0 AndAlso _newParticipants.Count = 0 Then
          Return GetParticipants(context).Where(query.AsExpression()).ToList()
        End If
        Return GetItemsWithCache(context, query)
      End Using
    End Function

    Private Function GetItemsWithCache(context As Entities, query As IQuery(Of CustomerProjectParticipant)) _
    As IEnumerable(Of CustomerProjectParticipant)
      ' Changed and deleted ids are excluded from the stored rows. For example, with stored A, B
      ' and C, where B is changed, C is deleted and D is new, the database returns only A. B and D
      ' are then appended if they match, so pending items follow stored ones.
      Dim ids = _changedParticipants.Select(Function(x) x.AssignmentUID).Union(_deletedParticipants)
      Dim participants = GetParticipants(context).Where(Function(x) Not ids.Contains(x.AssignmentUID)) _
                                                 .Where(query.AsExpression()).ToList()
      ' Pending items are filtered in memory with the same expression, and AddRange enumerates
      ' them at once.
      Dim newItems = _changedParticipants.Union(_newParticipants).AsQueryable().Where(query.AsExpression())
      participants.AddRange(newItems)
      Return participants
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of CustomerProjectParticipant).ClearChanges
      _changedParticipants.Clear()
      _deletedParticipants.Clear()
      _newParticipants.Clear()
    End Sub

    Public Sub SaveChanges() Implements IGenericRepository(Of CustomerProjectParticipant).SaveChanges
      If _changedParticipants.Count = 0 AndAlso _deletedParticipants.Count = 0 AndAlso _newParticipants.Count = 0 _
        Then Return
      Using context = _contextFactory.Invoke()
        ' The explicitly opened connection stays open for the loading queries and the final save.
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ' A failed save throws before this line, leaving the pending sets intact.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Stages pending work on a caller's context without saving or clearing. Unless ClearChanges
    ''' follows, a later SaveChanges stages the same work again.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedParticipants.Count > 0 Then SaveChangedParticipants(context)
      If _deletedParticipants.Count > 0 Then SaveDeletedParticipants(context)
      If _newParticipants.Count > 0 Then SaveNewParticipants(context)
    End Sub

    Private Sub SaveChangedParticipants(context As Entities)
      ' Rows whose ids are also deleted are not loaded, so they get no update.
      Dim ids = _changedParticipants.Where(Function(x) Not _deletedParticipants.Contains(x.AssignmentUID)) _
                                    .Select(Function(x) x.AssignmentUID)
      Dim participants = context.KundenprojektteilnehmerSet.Where(Function(x) ids.Contains(x.ProjektbearbeiterUID)) _
                                                           .ToList()
      For Each changedParticipant In _changedParticipants
        Dim participant = participants.FirstOrDefault(Function(x) x.ProjektbearbeiterUID =
                                                                  changedParticipant.AssignmentUID)
        ' A changed item with no stored row, such as one never saved, is skipped rather than
        ' inserted.
        If participant Is Nothing Then Continue For
        ' The key column is left as it is, and the copied values make the tracked entity save as
        ' an update.
        participant.BeschäftigungUID = changedParticipant.ParticipantUID
        participant.Funktion = changedParticipant.Function
        participant.ProjektUID = changedParticipant.ProjectUID
        participant.SortId = changedParticipant.SortId
      Next changedParticipant
    End Sub

    Private Sub SaveDeletedParticipants(context As Entities)
      ' Rows are loaded before removal; deleted ids with no stored row are ignored.
      Dim participants = (context.KundenprojektteilnehmerSet.Where(
                            Function(x) _deletedParticipants.Contains(x.ProjektbearbeiterUID))).ToList()
      context.KundenprojektteilnehmerSet.RemoveRange(participants)
    End Sub

    Private Sub SaveNewParticipants(context As Entities)
      Dim participants =
          _newParticipants.Select(
            Function(x) New Kundenprojektteilnehmer With {
                          .BeschäftigungUID = x.ParticipantUID,
                          .Funktion = x.Function,
                          .ProjektbearbeiterUID = x.AssignmentUID,
                          .ProjektUID = x.ProjectUID,
                          .SortId = x.SortId
            })
      context.KundenprojektteilnehmerSet.AddRange(participants)
    End Sub

    ''' <summary>
    ''' The stored rows as CustomerProjectParticipant items; the query runs when the caller enumerates it.
    ''' </summary>
    Private Function GetParticipants(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of CustomerProjectParticipant)
        ' The mapping mirrors SaveNewParticipants, taking AssignmentUID from ProjektbearbeiterUID,
        ' the id that every lookup and deletion here matches on.
        Return context.KundenprojektteilnehmerSet.Select(Function(x) New CustomerProjectParticipant With {
            .ParticipantUID = x.BeschäftigungUID,
            .Function = x.Funktion,
            .AssignmentUID = x.ProjektbearbeiterUID,
            .ProjectUID = x.ProjektUID,
            .SortId = x.SortId})
    End Function
  End Class
End Namespace
