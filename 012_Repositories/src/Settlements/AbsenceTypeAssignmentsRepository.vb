' Keeps pending additions, edits and removals of absence type assignments in memory and applies
' them to a caller-supplied Entities context. Reads open their own context from the factory, load
' stored rows for the requested models, and append the matching pending changed and new items.
' SaveChanges only stages updates, removals and inserts on the given context; it never commits
' them itself. The pending sets stay filled until ClearChanges is called.
Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements
Namespace Settlements
Partial Public Class AbsenceTypeAssignmentsRepository
    Implements IAbsenceTypeAssignmentsRepository

    ''' <summary>
    ''' Used only by reads; the save path works on the context passed to SaveChanges instead.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _changedAssignments As New HashSet(Of AbsenceTypeAssignment)
    ''' <summary>
    ''' Removals are keyed by AssignmentUID, because only the row key is needed to find stored rows
    ''' to remove.
    ''' </summary>
    Private _deletedAssignments As New HashSet(Of Guid)
    Private _newAssignments As New HashSet(Of AbsenceTypeAssignment)


    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        Me._contextFactory = contextFactory
    End Sub


    Public Sub Add(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.Add
        If assignment IsNot Nothing AndAlso Not _newAssignments.Contains(assignment) Then
            _newAssignments.Add(assignment)
        End If
    End Sub

    ''' <summary>
    ''' Deleting an item that is still pending as new just drops it, since it has no stored row yet.
    ''' Otherwise its key is queued for removal. In both cases it leaves the changed set, so a later
    ''' save never updates a row that is being removed.
    ''' </summary>
    Public Sub Delete(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.Delete
        If assignment IsNot Nothing AndAlso Not _deletedAssignments.Contains(assignment.AssignmentUID) Then
            If _newAssignments.Contains(assignment) Then
                _newAssignments.Remove(assignment)
            Else
                _deletedAssignments.Add(assignment.AssignmentUID)
            End If

            _changedAssignments.Remove(assignment)
        End If
    End Sub

    ''' <summary>
    ''' Pending new items are skipped because SaveNewAssignments reads their current property values
    ''' at save time anyway.
    ''' </summary>
    Public Sub MarkAsChanged(assignment As AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.MarkAsChanged
        If assignment IsNot Nothing AndAlso Not _newAssignments.Contains(assignment) AndAlso Not _changedAssignments.Contains(assignment) Then _
            _changedAssignments.Add(assignment)
    End Sub

    Public Function GetModelAbsenceTypeAssignments(modelIds As IEnumerable(Of Guid)) As IEnumerable(Of AbsenceTypeAssignment) Implements IAbsenceTypeAssignmentsRepository.GetModelAbsenceTypeAssignments
        ' Count enumerates modelIds. An empty list returns an empty array without opening a
        ' context.
        If modelIds Is Nothing Then
            Throw New ArgumentNullException(NameOf(modelIds))
        ElseIf modelIds.Count = 0 Then
            Return {}
        End If

        Using context As Entities = _contextFactory.Invoke()
            Dim assignments As List(Of AbsenceTypeAssignment) = GetAssignments(context).
                Where(Function(x) modelIds.Contains(x.ModelUID)).
                ToList()
            ' Pending items are matched in memory by ModelUID after the stored rows are loaded, so
            ' unsaved edits and additions show up in the result.
            assignments.AddRange(_changedAssignments.Union(_newAssignments).Where(Function(x) modelIds.Contains(x.ModelUID)))
            Return assignments
        End Using
    End Function

    Public Sub ClearChanges() Implements IAbsenceTypeAssignmentsRepository.ClearChanges
        _changedAssignments.Clear()
        _deletedAssignments.Clear()
        _newAssignments.Clear()
    End Sub


    ''' <summary>
    ''' Runs the updates first, then the removals, then the inserts. A set that is empty is skipped,
    ''' so it costs no database query.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedAssignments.Count > 0 Then SaveChangedAssignments(context)
        If _deletedAssignments.Count > 0 Then SaveDeletedAssignments(context)
        If _newAssignments.Count > 0 Then SaveNewAssignments(context)
    End Sub

    Private Sub SaveChangedAssignments(context As Entities)
        Dim assignmentIds As IEnumerable(Of Guid) = _changedAssignments.Select(Function(x) x.AssignmentUID)
        ' Loads the stored rows for all changed keys in one query and indexes them by key. A
        ' changed item whose row is not found is skipped silently.
        Dim assignments As Dictionary(Of Guid, FST_Abrechnungsmodelle_Fehlgründe) =
            context.FST_Abrechnungsmodelle_FehlgründeSet.
            Where(Function(x) assignmentIds.Contains(x.ZuweisungUID)).ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
        Dim modelAssignment As FST_Abrechnungsmodelle_Fehlgründe = Nothing
        For Each assignment As AbsenceTypeAssignment In _changedAssignments
            If assignments.TryGetValue(assignment.AssignmentUID, modelAssignment) Then
                modelAssignment.FehlgrundUID = assignment.TypeUID
                modelAssignment.ModellUID = assignment.ModelUID
            End If
        Next
    End Sub

    Private Sub SaveDeletedAssignments(context As Entities)
        ' ToList materialises the matching rows before they are passed to RemoveRange.
        context.FST_Abrechnungsmodelle_FehlgründeSet.
            RemoveRange(context.FST_Abrechnungsmodelle_FehlgründeSet.
                        Where(Function(x) _deletedAssignments.Contains(x.ZuweisungUID)).
                        ToList())
    End Sub

    Private Sub SaveNewAssignments(context As Entities)
        ' Each pending item becomes a new row and keeps its own AssignmentUID as the row key.
        context.FST_Abrechnungsmodelle_FehlgründeSet.
            AddRange(_newAssignments.Select(Function(assignment) New FST_Abrechnungsmodelle_Fehlgründe With {.FehlgrundUID = assignment.TypeUID,
                                                                                                              .ModellUID = assignment.ModelUID,
                                                                                                              .ZuweisungUID = assignment.AssignmentUID}))
    End Sub

    ''' <summary>
    ''' The stored rows as AbsenceTypeAssignment items; the query runs when the caller enumerates it.
    ''' </summary>
    Private Function GetAssignments(context As Entities) As IQueryable(Of AbsenceTypeAssignment)
        Return context.FST_Abrechnungsmodelle_FehlgründeSet.Select(Function(x) New AbsenceTypeAssignment With {
            .TypeUID = x.FehlgrundUID,
            .ModelUID = x.ModellUID,
            .AssignmentUID = x.ZuweisungUID})
    End Function

End Class
End Namespace
