' Keeps pending inserts, updates and deletes of assigned settlement models in memory and writes
' them to the ADR_Abrechnungsmodelle table only when SaveChanges is called. Add, Delete and
' MarkAsChanged fill three sets. The read methods consult these sets before querying, so reads
' reflect unsaved edits. SaveChanges creates a context from the factory, applies updates, then
' deletes, then inserts, commits once and clears the sets. The overload taking a context only
' stages the pending work on a caller's context, leaving the commit and the clearing to that
' caller.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.EmployeesAdministration.Employment

Namespace EmployeesAdministration.Employment


    Public Class AssignedSettlementModelRepository
        Implements IAssignedSettlementModelRepository


        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' A fresh context is created from the factory for every save and read, so no context
        ''' outlives a single call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If (contextFactory Is Nothing) Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory

        End Sub

        ''' <summary>
        ''' These three sets are the only state shared between calls. Deletions keep just the key,
        ''' because the delete step needs nothing else.
        ''' </summary>
        Private _changed As HashSet(Of AssignedSettlementModel) = New HashSet(Of AssignedSettlementModel)()
        Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)()
        Private _added As HashSet(Of AssignedSettlementModel) = New HashSet(Of AssignedSettlementModel)()

        Public Sub Add(assignedSettlementModel As AssignedSettlementModel) Implements IAssignedSettlementModelRepository.Add

            If assignedSettlementModel Is Nothing Then Return

            If Not _added.Contains(assignedSettlementModel) Then
                _added.Add(assignedSettlementModel)
            End If

        End Sub

        Public Sub Delete(assignedSettlementModel As AssignedSettlementModel) Implements IAssignedSettlementModelRepository.Delete

            If assignedSettlementModel Is Nothing Then Return

            ' Deleting a model that was added but never saved only cancels the add, so no DELETE
            ' is issued for a row that was never inserted.
            If _added.Contains(assignedSettlementModel) Then
                _added.Remove(assignedSettlementModel)

            Else
                _deleted.Add(assignedSettlementModel.AssignedSettlementModelUID)

            End If

            ' Dropping the model from the changed set keeps the update step from touching a row
            ' that is being deleted.
            _changed.Remove(assignedSettlementModel)

        End Sub

        Public Sub MarkAsChanged(assignedSettlementModel As AssignedSettlementModel) Implements IAssignedSettlementModelRepository.MarkAsChanged

            If assignedSettlementModel Is Nothing Then Return

            ' A model that is both added and marked changed finds no database row in the update
            ' step and is skipped there. The insert step then writes its current values.
            If Not _changed.Contains(assignedSettlementModel) Then
                _changed.Add(assignedSettlementModel)
            End If

        End Sub

        Public Sub ClearChanges() Implements IAssignedSettlementModelRepository.ClearChanges

            _added.Clear()
            _changed.Clear()
            _deleted.Clear()

        End Sub


        Public Sub SaveChanges() Implements IAssignedSettlementModelRepository.SaveChanges

            Using context = _contextFactory.Invoke()

                ' Opening the connection explicitly keeps one connection open for the update query
                ' and the final save until the context is disposed.
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()

                ' This runs only after context.SaveChanges returns. If the commit throws, the
                ' pending sets remain for another attempt.
                ClearChanges()

            End Using

        End Sub

        ''' <summary>
        ''' Stages all pending work on the given context without committing or clearing, in the
        ''' order updates, deletes, inserts.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)

            If _changed.Count > 0 Then

                SaveChangedAssignedSettlementModels(context)

            End If

            If _deleted.Count > 0 Then

                SaveDeletedAssignedSettlementModels(context)

            End If

            If _added.Count > 0 Then

                SaveNewAssignedSettlementModels(context)

            End If

        End Sub


        Private Sub SaveChangedAssignedSettlementModels(context As Entities)

            ' Contains on this sequence is translated into an IN list, so all changed rows are
            ' fetched in one query keyed by UID.
            Dim changedIDs = _changed.Select(Function(x) x.AssignedSettlementModelUID)

            Dim entities =
                context.ADR_AbrechnungsmodelleSet.Where(Function(x) changedIDs.Contains(x.ZuordnungUID)).ToDictionary(Function(x) x.ZuordnungUID, Function(x) x)

            Dim FSTEntity As ADR_Abrechnungsmodelle = Nothing

            ' Changed models with no matching row in the database are skipped without error.
            For Each assignedSettlementModel In _changed.ToArray

                ' get DB entity of changed assignedSettlementModel
                If entities.TryGetValue(assignedSettlementModel.AssignedSettlementModelUID, FSTEntity) Then

                    ' apply changes to DB entity
                    FSTEntity.BeschäftigungUID = assignedSettlementModel.EmploymentUID
                    FSTEntity.AbrechnungsmodellUID = assignedSettlementModel.SettlementModelUID
                    FSTEntity.GültigAb = assignedSettlementModel.ValidFrom
                    FSTEntity.GültigBis = assignedSettlementModel.ValidUntil
                    FSTEntity.Grundlohn = assignedSettlementModel.BasicWage
                    FSTEntity.Stundenlohn = assignedSettlementModel.HourlyWage
                    FSTEntity.Monatsgehalt = assignedSettlementModel.MonthlySalary

                End If

            Next

        End Sub

        Private Sub SaveDeletedAssignedSettlementModels(context As Entities)

            ' Stub entities carrying only the key are attached in the Deleted state, so rows are
            ' removed by key without being loaded first. A key with no row makes the commit fail
            ' with a concurrency exception.
            Dim deleted = _deleted.Select(Function(d) New ADR_Abrechnungsmodelle() With {.ZuordnungUID = d})

            For Each FSTEntity In deleted

                context.Entry(FSTEntity).State = EntityState.Deleted

            Next

        End Sub

        Private Sub SaveNewAssignedSettlementModels(context As Entities)

            Dim newFSTEntities As IEnumerable(Of ADR_Abrechnungsmodelle) =
                    _added.Select(Function(t) New ADR_Abrechnungsmodelle() With {
                              .ZuordnungUID = t.AssignedSettlementModelUID,
                              .BeschäftigungUID = t.EmploymentUID,
                              .AbrechnungsmodellUID = t.SettlementModelUID,
                              .GültigAb = t.ValidFrom,
                              .GültigBis = t.ValidUntil,
                              .Grundlohn = t.BasicWage,
                              .Stundenlohn = t.HourlyWage,
                              .Monatsgehalt = t.MonthlySalary
                                                  })

            ' AddRange marks every projected entity as Added, to be inserted on the context's
            ' SaveChanges.
            context.ADR_AbrechnungsmodelleSet.AddRange(newFSTEntities)

        End Sub

        Public Function GetAssignedSettlementModel(assignedSettlementModelUID As System.Guid) As AssignedSettlementModel Implements IAssignedSettlementModelRepository.GetAssignedSettlementModel

            ' try local cache
            Dim assignedSettlementModel = _changed.Union(_added).Where(Function(x) x.AssignedSettlementModelUID = assignedSettlementModelUID).FirstOrDefault

            ' The database is queried only when no unsaved model matches and the UID was not
            ' deleted locally. A pending delete therefore returns Nothing even though the row
            ' still exists.
            If assignedSettlementModel Is Nothing AndAlso Not _deleted.Contains(assignedSettlementModelUID) Then

                Using context = _contextFactory.Invoke().SetAsReadOnly()

                    assignedSettlementModel = GetAssignedSettlementModels(context).FirstOrDefault(Function(x) x.AssignedSettlementModelUID = assignedSettlementModelUID)

                End Using

            End If

            Return assignedSettlementModel

        End Function

        Public Function GetAssignedSettlementModels(employmentUID As System.Guid) As List(Of AssignedSettlementModel) Implements IAssignedSettlementModelRepository.GetAssignedSettlementModels

            Using context = _contextFactory.Invoke().SetAsReadOnly()

                ' Example: the database holds A, B and C for this employment. B is changed, C is
                ' deleted and D is added. Then ids is {B, D} and the exclusion list is {B, D, C}.
                Dim ids = _changed.Union(_added).Where(Function(x) x.EmploymentUID = employmentUID).Select(Function(x) x.AssignedSettlementModelUID).Distinct.ToList

                ' first, load assignedSettlementModels which are changed or are added
                Dim changedOrNewAssignedSettlementModels = ids.Union(_deleted).ToList

                ' Continuing the example, the query yields only A, and unioning the local B and D
                ' gives A, B, D. Local versions thus replace their database rows and deleted rows
                ' disappear.
                Return GetAssignedSettlementModels(context).Where(Function(t) t.EmploymentUID = employmentUID AndAlso
                                                                    Not changedOrNewAssignedSettlementModels.Contains(t.AssignedSettlementModelUID)).ToList.
                                                                        Union(_changed.Union(_added).Where(Function(x) x.EmploymentUID = employmentUID).ToList).ToList

            End Using

        End Function

        Private Function GetAssignedSettlementModels(context As Entities) As IQueryable(Of AssignedSettlementModel)

            ' The projection runs in SQL. SettlementModel is read from the related settlement
            ' model's name and is never written back by the save steps.
            Return From t In context.ADR_AbrechnungsmodelleSet Select New AssignedSettlementModel With {
                                                     .AssignedSettlementModelUID = t.ZuordnungUID,
                                                     .EmploymentUID = t.BeschäftigungUID,
                                                     .SettlementModelUID = t.AbrechnungsmodellUID,
                                                     .SettlementModel = t.FST_Abrechnungsmodelle.Bezeichnung,
                                                     .ValidFrom = t.GültigAb,
                                                     .ValidUntil = t.GültigBis,
                                                     .BasicWage = t.Grundlohn,
                                                     .HourlyWage = t.Stundenlohn,
                                                     .MonthlySalary = t.Monatsgehalt
                                                              }

        End Function

    End Class

End Namespace
