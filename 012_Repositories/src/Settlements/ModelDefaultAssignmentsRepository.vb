' Keeps an in-memory unit of work over stored default assignments of settlement models and lets
' reads see pending edits before they are written. Add, Delete and MarkAsChanged sort assignments
' into three pending sets, and the read methods merge those sets with rows fetched through a fresh
' context from the factory. SaveChanges copies the pending sets onto a context that the caller
' supplies, and ClearChanges empties them. Nothing here commits the context, and the sets stay
' filled until ClearChanges runs.
Imports Extensions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements
    Partial Public Class ModelDefaultAssignmentsRepository
        Implements IModelDefaultAssignmentsRepository

#Region "Fields"


        ''' <summary>
        ''' Called once per read to open a short-lived context, which each read disposes before it
        ''' returns. Saving uses the caller's context instead.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Stored assignments whose edited values replace the stored row on save. An assignment is
        ''' never put here while it is in the new set.
        ''' </summary>
        Private _changedAssignments As New HashSet(Of ModelDefaultAssignment)
        ''' <summary>
        ''' Ids of stored assignments to remove. Ids are kept rather than objects, so any instance
        ''' with that AssignmentUID counts as deleted.
        ''' </summary>
        Private _deletedAssignments As New HashSet(Of Guid)
        ''' <summary>
        ''' Assignments not yet stored. They are inserted with the values they hold when SaveChanges
        ''' runs.
        ''' </summary>
        Private _newAssignments As New HashSet(Of ModelDefaultAssignment)
#End Region

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))

            ' Every read and save path invokes the factory, so a missing one is rejected here
            ' rather than on first use.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If

            Me._contextFactory = contextFactory

        End Sub

#End Region

#Region "Methods"

        Public Sub Add(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.Add

            If assignment IsNot Nothing AndAlso Not Me._newAssignments.Contains(assignment) Then
                Me._newAssignments.Add(assignment)
            End If

        End Sub

        Public Sub Delete(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.Delete

            ' An id already queued for deletion is ignored, so a second Delete call changes
            ' nothing.
            If assignment IsNot Nothing AndAlso Not Me._deletedAssignments.Contains(assignment.AssignmentUID) Then
                ' Deleting an unsaved assignment only removes it from the new set, so no delete is
                ' issued for a row that was never stored.
                If Me._newAssignments.Contains(assignment) Then
                    Me._newAssignments.Remove(assignment)
                Else
                    Me._deletedAssignments.Add(assignment.AssignmentUID)
                End If

                ' Dropping any pending edit stops SaveChangedAssignments from updating a row that
                ' is being removed.
                Me._changedAssignments.Remove(assignment)
            End If

        End Sub

        Public Sub MarkAsChanged(assignment As ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.MarkAsChanged

            ' New assignments are skipped because their insert already takes their current values.
            If assignment IsNot Nothing AndAlso Not Me._changedAssignments.Contains(assignment) AndAlso Not Me._newAssignments.Contains(assignment) Then
                Me._changedAssignments.Add(assignment)
            End If

        End Sub

        Public Function GetAssignment(assignmentId As Guid) As ModelDefaultAssignment Implements IModelDefaultAssignmentsRepository.GetAssignment

            ' Pending copies are searched first, so an edited assignment is returned with its
            ' unsaved values instead of the stored ones.
            Dim assignment As ModelDefaultAssignment = Me._newAssignments.FirstOrDefault(Function(x) x.AssignmentUID = assignmentId)

            If assignment Is Nothing Then
                assignment = Me._changedAssignments.FirstOrDefault(Function(x) x.AssignmentUID = assignmentId)
            End If

            ' A deleted id skips the store, so the method returns Nothing for it, just as for an
            ' id that matches no row.
            If assignment Is Nothing AndAlso Not Me._deletedAssignments.Contains(assignmentId) Then

                Using context As Entities = Me._contextFactory.Invoke
                    assignment = Me.GetAssignments(context).FirstOrDefault(Function(x) x.AssignmentUID = assignmentId)
                End Using

            End If

            Return assignment

        End Function

        Public Function GetModelAssignments(modelIds As IEnumerable(Of Guid)) As IEnumerable(Of ModelDefaultAssignment) Implements IModelDefaultAssignmentsRepository.GetModelAssignments

            If modelIds Is Nothing Then
                Throw New ArgumentNullException("modelIds")
            End If

            ' Returns early so that no context is opened for an empty id list.
            If modelIds.Count = 0 Then
                Return New ModelDefaultAssignment() {}
            End If

            Using context As Entities = Me._contextFactory.Invoke
                ' Changed ids are excluded with deleted ones because their in-memory versions are
                ' appended below and would otherwise appear twice.
                Dim deletedAssignmentIds As IEnumerable(Of Guid) = Me._changedAssignments.Select(Function(x) x.AssignmentUID).Union(Me._deletedAssignments)

                ' ToList runs the query while the context is still open; a deferred query would
                ' fail once Using disposes it.
                Dim assignments As List(Of ModelDefaultAssignment) = Me.GetAssignments(context).Where(Function(x) modelIds.Contains(x.ModelUID) AndAlso Not deletedAssignmentIds.Contains(x.AssignmentUID)).ToList

                ' Example: stored rows A and B belong to model M, B is marked changed and C is
                ' added for M. The result is A from the store, followed by B with its edits and
                ' then C.
                Dim selectedAssignments As IEnumerable(Of ModelDefaultAssignment) = Me._changedAssignments.Union(Me._newAssignments).Where(Function(x) modelIds.Contains(x.ModelUID))

                assignments.AddRange(selectedAssignments)

                Return assignments
            End Using

        End Function

        Public Sub ClearChanges() Implements IModelDefaultAssignmentsRepository.ClearChanges

            Me._changedAssignments.Clear()
            Me._deletedAssignments.Clear()
            Me._newAssignments.Clear()

        End Sub

        ''' <summary>
        ''' Updates are staged first, then removals, then inserts. The Count checks skip the store
        ''' query when a set is empty.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If Me._changedAssignments.Count > 0 Then
                Me.SaveChangedAssignments(context)
            End If

            If Me._deletedAssignments.Count > 0 Then
                Me.SaveDeletedAssignments(context)
            End If

            If Me._newAssignments.Count > 0 Then
                Me.SaveNewAssignments(context)
            End If

        End Sub

        Private Sub SaveChangedAssignments(context As Entities)

            Dim changedAssignementIds As IEnumerable(Of Guid) = Me._changedAssignments.Select(Function(x) x.AssignmentUID)

            ' The rows are loaded through the given context so that it tracks them, and setting
            ' their properties below stages updates for its commit.
            Dim dictionary As Dictionary(Of Guid, FST_Abrechnungsmodelle_Standardzuweisungen) = context.FST_Abrechnungsmodelle_StandardzuweisungenSet.Where(Function(x) changedAssignementIds.Contains(x.ZuweisungUID)).ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
            Dim currentAssignment As FST_Abrechnungsmodelle_Standardzuweisungen = Nothing

            For Each assignment As ModelDefaultAssignment In _changedAssignments

                ' A changed assignment with no stored row is skipped silently, so it is neither
                ' updated nor inserted.
                If dictionary.TryGetValue(assignment.AssignmentUID, currentAssignment) Then
                    currentAssignment.AbteilungUID = assignment.DepartmentUID
                    currentAssignment.BetriebUID = assignment.BusinessUID
                    currentAssignment.GültigBis = assignment.ValidTo
                    currentAssignment.GültigVon = assignment.ValidFrom
                    currentAssignment.MitarbeitergruppeUID = assignment.EmploymentGroupUID
                    ' The enum is stored as its underlying integer, so a member with value 2 is
                    ' saved as 2, and an empty category stays Nothing.
                    currentAssignment.Mitarbeiterkategorie = If(assignment.EmployeeCategorie.HasValue, CInt(assignment.EmployeeCategorie.Value), CType(Nothing, Integer?))
                    currentAssignment.ModellUID = assignment.ModelUID
                End If

            Next

        End Sub

        Private Sub SaveDeletedAssignments(context As Entities)

            ' Only rows that exist are removed; queued ids with no matching row have no effect.
            context.FST_Abrechnungsmodelle_StandardzuweisungenSet.RemoveRange(context.FST_Abrechnungsmodelle_StandardzuweisungenSet.Where(Function(x) Me._deletedAssignments.Contains(x.ZuweisungUID)).ToList)

        End Sub

        Private Sub SaveNewAssignments(context As Entities)

            ' Select is deferred, so the entities are built when AddRange enumerates it, using the
            ' values the assignments hold at that moment.
            Dim assignments As IEnumerable(Of FST_Abrechnungsmodelle_Standardzuweisungen) = Me._newAssignments.Select(Function(assignment)
                                                                                                                          Return New FST_Abrechnungsmodelle_Standardzuweisungen With
                                                                                                                                {
                                                                                                                                    .AbteilungUID = assignment.DepartmentUID,
                                                                                                                                    .BetriebUID = assignment.BusinessUID,
                                                                                                                                    .GültigBis = assignment.ValidTo,
                                                                                                                                    .GültigVon = assignment.ValidFrom,
                                                                                                                                    .MitarbeitergruppeUID = assignment.EmploymentGroupUID,
                                                                                                                                    .Mitarbeiterkategorie = If(assignment.EmployeeCategorie.HasValue, CInt(assignment.EmployeeCategorie.Value), CType(Nothing, Integer?)),
                                                                                                                                    .ModellUID = assignment.ModelUID,
                                                                                                                                    .ZuweisungUID = assignment.AssignmentUID
                                                                                                                                }
                                                                                                                      End Function)

            ' ZuweisungUID is taken from AssignmentUID, so the id chosen before saving becomes the
            ' row key and GetAssignment finds the row by it afterwards.
            context.FST_Abrechnungsmodelle_StandardzuweisungenSet.AddRange(assignments)

        End Sub

        ''' <summary>
        ''' The stored rows as ModelDefaultAssignment items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetAssignments(context As Entities) As IQueryable(Of ModelDefaultAssignment)
            ' The rows are projected into ModelDefaultAssignment, which is not an entity type, so
            ' the context does not track the results. Edits to a returned assignment reach the
            ' store only after MarkAsChanged and SaveChanges.
            Return context.FST_Abrechnungsmodelle_StandardzuweisungenSet.Select(Function(x) New ModelDefaultAssignment With {
                .DepartmentUID = x.AbteilungUID,
                .BusinessUID = x.BetriebUID,
                .ValidTo = x.GültigBis,
                .ValidFrom = x.GültigVon,
                .EmploymentGroupUID = x.MitarbeitergruppeUID,
                .EmployeeCategorie = CType(x.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie?),
                .ModelUID = x.ModellUID,
                .AssignmentUID = x.ZuweisungUID})
        End Function

#End Region

    End Class

End Namespace
