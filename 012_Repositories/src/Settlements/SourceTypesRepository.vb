' Keeps an in-memory change set of source type assignments (new, changed and deleted) and overlays
' it on database rows when reading. GetModelAssignments opens its own context from the factory.
' SaveChanges applies the pending edits to a context supplied by the caller and does not commit
' that context. Saving does not empty the three sets; only ClearChanges resets them.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements
  ''' <inheritdoc />
  Public Class SourceTypesRepository
    Implements ISourceTypesRepository


#Region " Private Constants "



#End Region ' Private Constants


#Region " Private Fields "

    Private ReadOnly _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Edited assignments that already exist in the database; MarkAsChanged never adds one that is
    ''' still in _newAssignments.
    ''' </summary>
    Private ReadOnly _changedAssignments As HashSet(Of TypeAssignment) = New HashSet(Of TypeAssignment)
    ''' <summary>
    ''' Only the IDs are kept, because removal only needs the key to find the row.
    ''' </summary>
    Private ReadOnly _deletedAssignments As HashSet(Of Guid) = New HashSet(Of Guid)
    Private ReadOnly _newAssignments As HashSet(Of TypeAssignment) = New HashSet(Of TypeAssignment)

#End Region ' Private Fields


#Region " Conctructor "

    ''' <inheritdoc />
    Public Sub New(contextFactory As Func(Of Entities))
      ' A Nothing factory is ignored, which leaves _contextFactory as Nothing.
      If contextFactory IsNot Nothing Then _contextFactory = contextFactory
    End Sub


#End Region ' Conctructor


#Region " Public Methods "

    ''' <inheritdoc />
    Public Sub Add(assignment As TypeAssignment) Implements ISourceTypesRepository.Add
      If assignment IsNot Nothing Then _newAssignments.Add(assignment)
    End Sub

    ''' <inheritdoc />
    Public Sub Delete(assignment As TypeAssignment) Implements ISourceTypesRepository.Delete
      ' Deleting the same assignment twice does nothing the second time.
      If assignment Is Nothing OrElse _deletedAssignments.Contains(assignment.AssignmentUID) Then Exit Sub

      ' An assignment that was never saved is just dropped from the new set, so it is neither
      ' inserted nor deleted in the database.
      If _newAssignments.Contains(assignment) Then
        _newAssignments.Remove(assignment)
      Else
        _deletedAssignments.Add(assignment.AssignmentUID)
      End If
      ' Stops a pending update from being applied to a row that is being deleted.
      _changedAssignments.Remove(assignment)
    End Sub

    ''' <inheritdoc />
    Public Sub MarkAsChanged(assignment As TypeAssignment) Implements ISourceTypesRepository.MarkAsChanged
      ' A new assignment needs no change tracking because SaveNewAssignments inserts it from its
      ' current values.
      If assignment IsNot Nothing AndAlso Not _newAssignments.Contains(assignment) Then _changedAssignments.Add(assignment)
    End Sub

    ''' <inheritdoc />
    Public Function GetModelAssignments(modelIds As IEnumerable(Of Guid)) As IList(Of TypeAssignment) Implements ISourceTypesRepository.GetModelAssignments
      Using context As Entities = _contextFactory.Invoke()
        ' Changed rows are left out of the query so their in-memory versions can replace them
        ' below, and deleted rows are left out so they disappear.
        Dim excludedIds = _changedAssignments.Select(Function(x) x.AssignmentUID).Union(_deletedAssignments).ToArray()

        Dim result = From ass In context.FST_Abrechnungsmodelle_ModellartenSet
                     Join type In context.TypenSet On ass.TypUID Equals type.TypUID
                     Where modelIds.Contains(ass.ModellUID) AndAlso Not excludedIds.Contains(ass.ZuweisungUID)
                     Select New TypeAssignment With {
                         .AssignmentUID = ass.ZuweisungUID,
                         .ModelUID = ass.ModellUID,
                         .TypeColor = type.Farbe,
                         .TypeName = type.Bezeichnung,
                         .TypeSortId = type.SortId,
                         .TypeUID = type.TypUID,
                         .TypeType = CType(type.Typ, TypTypen)}

        Dim assignments = result.ToList()
        ' Example: the database holds A and B for model M, A is deleted, B is changed and C is
        ' new. The query returns nothing, and this line adds B (in-memory) and C.
        assignments.AddRange(_changedAssignments.Union(_newAssignments).Where(Function(x) modelIds.Contains(x.ModelUID)))

        Return assignments
      End Using
    End Function

    ''' <inheritdoc />
    Public Sub ClearChanges() Implements ISourceTypesRepository.ClearChanges
      _changedAssignments.Clear()
      _deletedAssignments.Clear()
      _newAssignments.Clear()
    End Sub

    ''' <inheritdoc />
    Public Sub SaveChanges(context As Entities)
      ' Applied in this order: updates, then removals, then inserts.
      If _changedAssignments.Count > 0 Then SaveChangedAssignments(context)
      If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
      If _newAssignments.Count > 0 Then SaveNewAssignments(context)
    End Sub

#End Region ' Public Methods


#Region " Private Methods "

    Private Sub SaveChangedAssignments(context As Entities)
      Dim assignmentIDs = _changedAssignments.Select(Function(x) x.AssignmentUID)
      ' Loads the matching rows into memory and keys them by assignment ID for the lookup below.
      Dim existingAss = context.FST_Abrechnungsmodelle_ModellartenSet.Where(Function(x) assignmentIDs.Contains(x.ZuweisungUID)).ToList().ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)

      Dim existing As FST_Abrechnungsmodelle_Modellarten = Nothing
      For Each viewModelProxy In _changedAssignments
        ' A changed assignment whose row is not found is skipped.
        If existingAss.TryGetValue(viewModelProxy.AssignmentUID, existing) Then
          existing.ModellUID = viewModelProxy.ModelUID
          existing.TypUID = viewModelProxy.TypeUID
        End If
      Next

    End Sub

    Private Sub SaveDeletedAssignments(context As Entities)
      ' Loads the rows whose IDs are pending deletion and removes them; IDs with no row are
      ' ignored.
      context.FST_Abrechnungsmodelle_ModellartenSet.RemoveRange(context.FST_Abrechnungsmodelle_ModellartenSet.Where(Function(x) _deletedAssignments.Contains(x.ZuweisungUID)).ToList())
    End Sub

    Private Sub SaveNewAssignments(context As Entities)
      ' The Select builds one entity per new assignment, copying its model, type and assignment
      ' IDs, when AddRange enumerates it.
      Dim assignments = _newAssignments.Select(Function(x) New FST_Abrechnungsmodelle_Modellarten With {.ModellUID = x.ModelUID, .TypUID = x.TypeUID, .ZuweisungUID = x.AssignmentUID})
      context.FST_Abrechnungsmodelle_ModellartenSet.AddRange(assignments)
    End Sub


#End Region ' Private Methods


  End Class
End Namespace
