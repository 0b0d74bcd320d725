' Buffers additions, edits and deletions of degree-of-disability records in memory and writes them
' to the Entities context in one batch. Add, MarkAsChanged and Delete only update three pending
' sets. SaveChanges opens a new context, applies edits, then deletions by key, then inserts,
' commits, and clears the sets. GetEmployeeDegreesOfDisability merges pending records with stored
' rows not yet superseded, so reads reflect unsaved work. Added and changed items are tracked by
' object, so the HashSets depend on the model's equality, while deletions are tracked by UID.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration
Imports ExtensionMethods

Public Class EmployeeDegreeOfDisabilityRepository
    Implements IDegreeOfDisabilityRepository

    ''' <summary>
    ''' Invoked once per save or read; each context it returns is disposed at the end of that call.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _changed As New HashSet(Of DegreeOfDisability)
    ''' <summary>
    ''' Holds only keys, because a delete needs nothing but the UID of the stored row.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of DegreeOfDisability)

    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If

        _contextFactory = contextFactory

    End Sub

    Public Sub Add(employeeDegreeOfDisability As DegreeOfDisability) Implements IDegreeOfDisabilityRepository.Add

        ' Null and already queued items are ignored, so repeated calls queue one insert.
        If employeeDegreeOfDisability IsNot Nothing AndAlso Not _added.Contains(employeeDegreeOfDisability) Then
            _added.Add(employeeDegreeOfDisability)
        End If

    End Sub

    Public Sub Delete(employeeDegreeOfDisability As DegreeOfDisability) Implements IDegreeOfDisabilityRepository.Delete

        If employeeDegreeOfDisability IsNot Nothing Then
            ' An item added but never saved is simply dropped from the pending inserts so nothing
            ' reaches the database; otherwise its UID is queued for removal.
            If _added.Contains(employeeDegreeOfDisability) Then
                _added.Remove(employeeDegreeOfDisability)
            Else
                _deleted.Add(employeeDegreeOfDisability.DegreeOfDisabilityUID)
            End If

            ' Also forgets any pending edit so no update is staged for a row being removed.
            _changed.Remove(employeeDegreeOfDisability)
        End If

    End Sub

    Public Sub MarkAsChanged(employeeDegreeOfDisability As DegreeOfDisability) Implements IDegreeOfDisabilityRepository.MarkAsChanged

        If employeeDegreeOfDisability IsNot Nothing AndAlso Not _changed.Contains(employeeDegreeOfDisability) Then
            _changed.Add(employeeDegreeOfDisability)
        End If

    End Sub

    Public Sub ClearChanges() Implements IDegreeOfDisabilityRepository.ClearChanges

        ' Discards all pending work without writing it; SaveChanges calls this only after the
        ' commit.
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()

    End Sub

    Public Sub SaveChanges() Implements IDegreeOfDisabilityRepository.SaveChanges

        Using context = _contextFactory.Invoke()

            ' Opening the connection explicitly keeps one connection open for the lookup query and
            ' the commit within this context.
            context.Database.Connection.Open()

            SaveChanges(context)

            context.SaveChanges()

            ' Reached only if context.SaveChanges did not throw, so a failed save leaves the
            ' pending sets intact for another attempt.
            ClearChanges()
        End Using

    End Sub

    ''' <summary>
    ''' Stages pending work on a caller's context without committing or clearing, so several
    ''' repositories can share one transaction.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)

        If _changed.Count > 0 Then
            SaveChangedEmployeeDegreesOfDisability(context)
        End If

        If _deleted.Count > 0 Then
            SaveDeletedEmployeeDegreesOfDisability(context)
        End If

        If _added.Count > 0 Then
            SaveNewEmployeeDegreesOfDisability(context)
        End If

    End Sub

    Private Sub SaveChangedEmployeeDegreesOfDisability(context As Entities)

        Dim changedGraduationUlds = _changed.Select(Function(x) x.DegreeOfDisabilityUID)
        ' Loads all edited rows in one query keyed by UID; an edited item with no stored row is
        ' silently skipped below.
        Dim changedGraduations = context.ADR_BehinderungsgradeSet.Where(Function(x) changedGraduationUlds.Contains(x.BehinderungsgradUID)).ToDictionary(Function(x) x.BehinderungsgradUID, Function(x) x)
        Dim updatedGraduation As ADR_Behinderungsgrade = Nothing

        For Each changedGraduation In _changed
            If changedGraduations.TryGetValue(changedGraduation.DegreeOfDisabilityUID, updatedGraduation) Then
                updatedGraduation.GültigAb = changedGraduation.ValidFrom
                updatedGraduation.Grad = changedGraduation.Value
                updatedGraduation.Aussteller = changedGraduation.ExhibitoryAdministration
            End If
        Next

    End Sub

    Private Sub SaveDeletedEmployeeDegreesOfDisability(context As Entities)

        ' Attaches key-only stub entities marked Deleted, so rows are removed without loading them
        ' first.
        For Each obsoleteEmployeeGraduation In _deleted.Select(Function(x) New ADR_Behinderungsgrade() With {.BehinderungsgradUID = x}).ToList()
            context.Entry(obsoleteEmployeeGraduation).State = EntityState.Deleted
        Next

    End Sub

    Private Sub SaveNewEmployeeDegreesOfDisability(context As Entities)

        ' This projection is lazy; AddRange enumerates it and stages one insert per pending item.
        Dim newEmployeeGraduations = _added.Select(Function(x) New ADR_Behinderungsgrade() With
                                                       {
                                                       .BehinderungsgradUID = x.DegreeOfDisabilityUID,
                                                       .MitarbeiterUID = x.EmployeeUID,
                                                       .GültigAb = x.ValidFrom,
                                                       .Grad = x.Value,
                                                       .Aussteller = x.ExhibitoryAdministration
                                                       })

        context.ADR_BehinderungsgradeSet.AddRange(newEmployeeGraduations)

    End Sub

    Public Function GetEmployeeDegreesOfDisability(employeeUID As Guid) As IEnumerable(Of DegreeOfDisability) Implements IDegreeOfDisabilityRepository.GetEmployeeDegreesOfDisability

        Using context = _contextFactory.Invoke.SetAsReadOnly

            ' Pending edits and inserts for this employee take precedence over stored rows.
            Dim changedEmployeeGraduations = _changed.Union(_added).Where(Function(x) x.EmployeeUID = employeeUID)

            ' Stored rows whose UID is edited, added or deleted are excluded; e.g. stored A and B
            ' with A deleted and B edited yields only the edited B.
            Dim changedUlds = changedEmployeeGraduations.Select(Function(x) x.DegreeOfDisabilityUID).Union(_deleted).ToList

            Dim contextEmployeeGraduations = (From databaseEmployeeGraduation In context.ADR_BehinderungsgradeSet
                                              Where databaseEmployeeGraduation.MitarbeiterUID = employeeUID AndAlso Not changedUlds.Contains(databaseEmployeeGraduation.BehinderungsgradUID)
                                              Select New DegreeOfDisability With
                                                {
                                                .DegreeOfDisabilityUID = databaseEmployeeGraduation.BehinderungsgradUID,
                                                .EmployeeUID = databaseEmployeeGraduation.MitarbeiterUID,
                                                .ValidFrom = databaseEmployeeGraduation.GültigAb,
                                                .Value = databaseEmployeeGraduation.Grad,
                                                .ExhibitoryAdministration = databaseEmployeeGraduation.Aussteller
                                                }).ToList

            ' Union removes duplicates by the model's equality; the pending part reads only
            ' in-memory sets, so it is safe to enumerate after the context is disposed.
            Return changedEmployeeGraduations.Union(contextEmployeeGraduations)
        End Using

    End Function

End Class
