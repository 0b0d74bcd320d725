' Keeps wage element-to-model assignments and moves them between in-memory change lists and the
' FST_Abrechnungsmodelle_Lohnbestandteile table. Add, Delete and MarkAsChanged hand entities to
' the base class, and SaveChanges later turns its _added, _changed and _deleted lists into
' inserts, updates and removals on a context the caller supplies. Reads open their own context
' from the factory and join assignment rows with their wage elements. The results then go through
' the base class's local change handling. SaveChanges only stages work on the context and never
' commits it; committing is left to the caller.
Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports ExtensionMethods.EntityExtensions.LambdaExtension

Namespace Settlements
Public Class ModelWageElementAssignmentsRepository
    Inherits RepositoryBase(Of ModelWageElementAssignment)
    Implements IModelWageElementAssignmentsRepository

    ''' <summary>
    ''' Called once per read to get a new context, which is disposed after that read; writes use the
    ''' context passed to SaveChanges instead.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then _
            Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Adds an assignment to the repository.
    ''' </summary>
    ''' <param name="assignment">The wage element-to-model assignment to be added.</param>
    Public Overrides Sub Add(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.Add
        MyBase.Add(assignment)
    End Sub

    ''' <summary>
    ''' Deletes a wage element-to-model assignment from the repository.
    ''' </summary>
    ''' <param name="assignment">The wage element-to-model assignment to be deleted.</param>
    Public Overrides Sub Delete(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.Delete
        MyBase.Delete(assignment)
    End Sub

    ''' <summary>
    ''' Marks an assignment as changed in order to save it later on.
    ''' </summary>
    ''' <param name="assignment">The assignment to be marked as changed.</param>
    Public Overrides Sub MarkAsChanged(assignment As ModelWageElementAssignment) Implements IModelWageElementAssignmentsRepository.MarkAsChanged
        MyBase.MarkAsChanged(assignment)
    End Sub

    ''' <summary>
    ''' Clears the caches of changed entities.
    ''' </summary>
    Public Overrides Sub ClearChanges() Implements IModelWageElementAssignmentsRepository.ClearChanges
        MyBase.ClearChanges()
    End Sub

    ''' <summary>
    ''' Runs inserts, then updates, then removals, skipping a step when its list is empty. Nothing
    ''' is written to the database here: rows are only added to, changed in or removed from the
    ''' given context.
    ''' </summary>
    Public Overloads Sub SaveChanges(context As Entities)
        If _added.Count > 0 Then _
            SaveAdded(context)

        If _changed.Count > 0 Then _
            SaveChanged(context)

        If _deleted.Count > 0 Then _
            SaveDeleted(context)
    End Sub

    Private Sub SaveAdded(context As Entities)
        ' Each pending assignment becomes one new row whose ZuweisungUID is the assignment's Id,
        ' so later updates and deletes can find it by that key.
        Dim elementModels = From assignment In _added
                            Select New FST_Abrechnungsmodelle_Lohnbestandteile() With
                            {
                                .LohnbestandteilUID = assignment.ElementId,
                                .ModellUID = assignment.ModelId,
                                .ZuweisungUID = assignment.Id
                            }
        context.FST_Abrechnungsmodelle_LohnbestandteileSet.AddRange(elementModels)
    End Sub

    Private Sub SaveChanged(context As Entities)
        Dim lohnbestandteilIds = From item In _changed
                                 Select item.Id

        ' Loads only the stored rows whose ZuweisungUID matches a changed assignment's Id;
        ' ToDictionary throws if two loaded rows share a ZuweisungUID.
        Dim elementModelDict = (From item In context.FST_Abrechnungsmodelle_LohnbestandteileSet
                               Where lohnbestandteilIds.Contains(item.ZuweisungUID)
                               Select item).
                               ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)

        Dim elementModel As FST_Abrechnungsmodelle_Lohnbestandteile = Nothing
        For Each assignment In _changed
            ' A changed assignment with no stored row is skipped without error. Found rows are
            ' edited in place on the context's own entities, so the new element and model ids go
            ' out when that context is saved.
            If elementModelDict.TryGetValue(assignment.Id, elementModel) Then
                elementModel.LohnbestandteilUID = assignment.ElementId
                elementModel.ModellUID = assignment.ModelId
            End If
        Next
    End Sub

    Private Sub SaveDeleted(context As Entities)
        Dim lohnbestandteilIds = From item In _deleted
                                 Select item.Id

        ' ToList loads the matching rows before RemoveRange marks them for deletion; deleted ids
        ' with no stored row are simply ignored.
        context.FST_Abrechnungsmodelle_LohnbestandteileSet.
        RemoveRange(context.FST_Abrechnungsmodelle_LohnbestandteileSet.
                    Where(Function(x) lohnbestandteilIds.Contains(x.ZuweisungUID)).
                    ToList)
    End Sub

    Public Async Function GetAssignmentsAsync(modelIds As IEnumerable(Of Guid)) As Threading.Tasks.Task(Of IList(Of ModelWageElementAssignment)) Implements IModelWageElementAssignmentsRepository.GetAssignmentsAsync
        ' Null or empty input returns an empty array without opening a context. Count enumerates
        ' modelIds here, and the query and the local filter below enumerate it again.
        If modelIds Is Nothing OrElse
           modelIds.Count = 0 Then
            Return {}
        End If

        Dim result = Await GetAssignmentsAsync(Function(x) modelIds.Contains(x.ModellUID)).
                                            ConfigureAwait(False)
        ' HandleLocalChanges receives the loaded list, the Id as key and the same model filter
        ' applied to in-memory assignments.
        HandleLocalChanges(result, Function(x) x.Id, Function(x) modelIds.Contains(x.ModelId))

        Return result
    End Function

    Private Async Function GetAssignmentsAsync(query As Expression(Of Func(Of FST_Abrechnungsmodelle_Lohnbestandteile, Boolean))) As Threading.Tasks.Task(Of List(Of ModelWageElementAssignment))
        ' The query is awaited inside Using so the context is disposed only after the list has
        ' been fully loaded.
        Using context = _contextFactory()
            Return Await GetAssignmentsAsync(context, query).
                         ConfigureAwait(False)
        End Using
    End Function

    Private Shared Async Function GetAssignmentsAsync(context As Entities, query As Expression(Of Func(Of FST_Abrechnungsmodelle_Lohnbestandteile, Boolean))) As Threading.Tasks.Task(Of List(Of ModelWageElementAssignment))
        ' Inner join on LohnbestandteilUID: an assignment whose wage element row does not exist is
        ' left out of the result. Name, color and sort id come from the element row, while Id,
        ' ElementId and ModelId come from the assignment row.
        Dim entries = context.FST_Abrechnungsmodelle_LohnbestandteileSet.
                      Where(query).
                      Join(context.LohnbestandteileSet,
                      Function(assignment) assignment.LohnbestandteilUID,
                      Function(element) element.LohnbestandteilUID,
                      Function(assignment, element) New ModelWageElementAssignment With
                          {
                              .ElementColor = element.Farbe,
                              .ElementId = assignment.LohnbestandteilUID,
                              .ElementName = element.Bezeichnung,
                              .ElementSortId = element.SortId,
                              .Id = assignment.ZuweisungUID,
                              .ModelId = assignment.ModellUID
                          }).
                      ToListAsync().
                      ConfigureAwait(False)

        Return Await entries
    End Function

End Class
End Namespace
