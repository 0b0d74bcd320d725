' Buffers additions, edits and deletions of model-to-type assignments in memory, then writes them
' to an Entities context on demand. Add, Delete and MarkAsChanged only fill three pending sets.
' GetModelAssignments reads the stored rows and overlays those sets, so callers see the pending
' state before it is saved. SaveChanges turns the sets into entity updates, removals and inserts
' on a context the caller supplies, and ClearChanges empties the sets.
Imports Models.Settlements
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources

Namespace Settlements
Public Class TypeAssignmentsRepository
  Implements ITypeAssignmentsRepository

  Private _contextFactory As Func(Of Entities)

  ''' <summary>
  ''' Pending edits to stored assignments; Delete takes an entry out again.
  ''' </summary>
  Private _changedAssignments As New HashSet(Of TypeAssignment)
  ''' <summary>
  ''' Ids of stored assignments to remove; only the key is needed for the database delete and for
  ''' hiding rows on read.
  ''' </summary>
  Private _deletedAssignments As New HashSet(Of Guid)
  Private _newAssignments As New HashSet(Of TypeAssignment)

  Sub New(contextFactory As Func(Of Entities))
    If contextFactory IsNot Nothing Then _contextFactory = contextFactory
  End Sub

  Public Sub Add(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.Add

    If assignment Is Nothing Then Return

    _newAssignments.Add(assignment)
  End Sub

  Public Sub Delete(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.Delete
    If assignment Is Nothing Then Return
    If _deletedAssignments.Contains(assignment.AssignmentUID) Then Return

    ' An assignment still in the new set was never stored, so dropping it from that set undoes it;
    ' only stored ones need their id recorded for removal.
    If _newAssignments.Contains(assignment) Then
      _newAssignments.Remove(assignment)
    Else
      _deletedAssignments.Add(assignment.AssignmentUID)
    End If

    _changedAssignments.Remove(assignment)
  End Sub

  Public Sub MarkAsChanged(assignment As TypeAssignment) Implements ITypeAssignmentsRepository.MarkAsChanged
    If assignment Is Nothing Then Return
    ' A new assignment is inserted from its property values at save time, so it does not also need
    ' to be tracked as changed.
    If _newAssignments.Contains(assignment) Then Return

    _changedAssignments.Add(assignment)
  End Sub
#Disable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Disable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
#Disable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Disable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
  Public Function GetModelAssignments(modelIds As IEnumerable(Of Guid)) As IList(Of TypeAssignment) Implements ITypeAssignmentsRepository.GetModelAssignments
    Using context = _contextFactory.Invoke
      ' Ids of stored rows to hide: edited ones are replaced by their in-memory object, and
      ' deleted ones are dropped.
      Dim existingToDeleteIds = (From assignment In _changedAssignments
                                 Select assignment.AssignmentUID).Union(_deletedAssignments)

      Dim modelAssignments = (From ass In context.FST_Abrechnungsmodelle_TypenSet
                       Join type In context.TypenSet On ass.TypUID Equals type.TypUID
                       Where modelIds.Contains(ass.ModellUID)
                       Select New TypeAssignment() With {.AssignmentUID = ass.ZuweisungUID,
                                                         .ModelUID = ass.ModellUID,
                                                         .TypeColor = type.Farbe,
                                                         .TypeName = type.Bezeichnung,
                                                         .TypeSortId = type.SortId,
                                                         .TypeUID = type.TypUID,
                                                         .TypeType = CType(type.Typ, TypTypen)}).ToList

      ' For example, a stored row that was edited is removed here and re-added below as the
      ' pending object, so its current ModelUID decides whether it appears.
      modelAssignments.RemoveAll(Function(x) existingToDeleteIds.Contains(x.AssignmentUID))

      ' Pending edits and inserts are filtered by their own ModelUID, so an assignment moved to a
      ' requested model shows up even if its stored row belonged to another model.
      modelAssignments.AddRange((From assignment In _changedAssignments.Union(_newAssignments)
                           Where modelIds.Contains(assignment.ModelUID)))

      Return modelAssignments
    End Using
  End Function
#Enable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Enable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen
#Enable Warning BC42105 ' Funktion gibt nicht auf allen Pfaden einen Wert zurück
#Enable Warning BC42106 ' Die Funktion des Inlinesubs wird nie zugewiesen

  Public Sub ClearChanges() Implements ITypeAssignmentsRepository.ClearChanges
    _changedAssignments.Clear()
    _deletedAssignments.Clear()
    _newAssignments.Clear()
  End Sub

  ''' <summary>
  ''' Only stages changes on the given context; it neither persists the context nor clears the
  ''' pending sets, so the caller does both.
  ''' </summary>
  Public Sub SaveChanges(context As Entities)
    If _changedAssignments.Count > 0 Then SaveChangedAssignments(context)
    If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
    If _newAssignments.Count > 0 Then SaveNewAssignments(context)
  End Sub

  Private Sub SaveChangedAssignments(context As Entities)
    Dim changedAssignmentIds = _changedAssignments.Select(Function(y) y.AssignmentUID)
    Dim assignmentsToSave = (From x In context.FST_Abrechnungsmodelle_TypenSet
                             Where changedAssignmentIds.Contains(x.ZuweisungUID))
    Dim actualAssignmentDictionary = assignmentsToSave.ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
    Dim actualAssignment As FST_Abrechnungsmodelle_Typen = Nothing

    For Each updatedAssignment In _changedAssignments
      ' Rows not found in the database are skipped; only the model and type ids are written back.
      If actualAssignmentDictionary.TryGetValue(updatedAssignment.AssignmentUID, actualAssignment) Then
        actualAssignment.ModellUID = updatedAssignment.ModelUID
        actualAssignment.TypUID = updatedAssignment.TypeUID
      End If
    Next
  End Sub

  Private Sub SaveDeletedAssignments(context As Entities)
    context.FST_Abrechnungsmodelle_TypenSet.RemoveRange((From x In context.FST_Abrechnungsmodelle_TypenSet
                                                         Where _deletedAssignments.Contains(x.ZuweisungUID)).ToList)
  End Sub

  Private Sub SaveNewAssignments(context As Entities)
    ' Each insert keeps the assignment's own id, so a later edit or delete by that id finds the
    ' row.
    Dim newAssignmentEFs = From x In _newAssignments
                           Select New FST_Abrechnungsmodelle_Typen() With {.ModellUID = x.ModelUID, .TypUID = x.TypeUID, .ZuweisungUID = x.AssignmentUID}
    context.FST_Abrechnungsmodelle_TypenSet.AddRange(newAssignmentEFs)
  End Sub
End Class
End Namespace
