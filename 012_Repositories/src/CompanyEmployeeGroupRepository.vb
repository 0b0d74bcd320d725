' Keeps pending edits to employee groups in memory and writes them to the HR database in one pass.
' Add, Delete and MarkAsChanged fill three pending sets. SaveChanges opens a context from the
' factory, stages updates, then deletions, then inserts, commits, and clears the sets.
' GetEmployeeGroups merges the pending changed and added groups with the database rows whose UIDs
' are not pending, so a deleted group disappears from results before it is saved.
Imports Models
Imports Models.EmployeesAdministration.Company

Public Class CompanyEmployeeGroupRepository
    Implements ICompanyEmployeeGroupRepository

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Changed and added groups are held as instances, compared by EmployeeGroup's own equality,
    ''' while deletions keep only the UID, which is all the delete step needs.
    ''' </summary>
    Private _changed As New HashSet(Of EmployeeGroup)
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of EmployeeGroup)


    Public Sub Add(employeeGroup As EmployeeGroup) Implements ICompanyEmployeeGroupRepository.Add
        ' A null group is ignored, and adding the same instance twice still yields one insert.
        If employeeGroup IsNot Nothing AndAlso Not _added.Contains(employeeGroup) Then _added.Add(employeeGroup)
    End Sub

    Public Sub Delete(employeeGroup As EmployeeGroup) Implements ICompanyEmployeeGroupRepository.Delete
        If employeeGroup IsNot Nothing Then
            ' A group that was added but never saved is just dropped from the pending inserts, so
            ' no delete is sent for a row the database does not have.
            If _added.Contains(employeeGroup) Then
                _added.Remove(employeeGroup)
            Else
                _deleted.Add(employeeGroup.EmployeeGroupUID)
            End If
            ' Removing it from the changed set stops an update from being staged for a row that is
            ' being deleted.
            _changed.Remove(employeeGroup)
        End If
    End Sub

    Public Sub MarkAsChanged(employeeGroup As EmployeeGroup) Implements ICompanyEmployeeGroupRepository.MarkAsChanged
        ' Marking an added group as changed puts it in both sets; at save the update finds no
        ' database row and skips it, and the insert writes its current values.
        If employeeGroup IsNot Nothing AndAlso Not _changed.Contains(employeeGroup) Then _changed.Add(employeeGroup)
    End Sub

    Public Sub ClearChanges() Implements ICompanyEmployeeGroupRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements ICompanyEmployeeGroupRepository.SaveChanges
        ' ClearChanges runs only after the commit succeeds, so if context.SaveChanges throws, the
        ' pending sets stay intact for another attempt.
        Using context = _contextFactory.Invoke
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()

            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages all pending work on a caller's context without committing or clearing, so several
    ''' repositories can share one transaction.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        If _changed.Count > 0 Then SaveChangedCompanyEmployeeGroups(context)
        If _deleted.Count > 0 Then SaveDeletedCompanyEmployeeGroups(context)
        If _added.Count > 0 Then SaveNewCompanyEmployeeGroups(context)
    End Sub

    Private Sub SaveChangedCompanyEmployeeGroups(context As Lorvator.DataModels.HumanResources.Entities)
        Dim updateUIDs = _changed.Select(Function(x) x.EmployeeGroupUID)
        Dim dbEmployeeGroupsDict = context.FST_MitarbeitergruppenSet.Where(Function(g) updateUIDs.Contains(g.MitarbeitergruppeUID)).ToDictionary(Function(x) x.MitarbeitergruppeUID, Function(x) x)
        Dim dbEmployeeGroup As Lorvator.DataModels.HumanResources.FST_Mitarbeitergruppen = Nothing
        For Each employeeGroup In _changed
            ' A changed group with no matching database row is skipped without an error.
            If dbEmployeeGroupsDict.TryGetValue(employeeGroup.EmployeeGroupUID, dbEmployeeGroup) Then
                dbEmployeeGroup.MitarbeitergruppeId = employeeGroup.Id
                dbEmployeeGroup.Bezeichnung = employeeGroup.Title
                dbEmployeeGroup.Kürzel = employeeGroup.ShortName
                dbEmployeeGroup.SortId = employeeGroup.SortId
                dbEmployeeGroup.Farbe = employeeGroup.Color
                dbEmployeeGroup.Storno = employeeGroup.Storno
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanyEmployeeGroups(context As Lorvator.DataModels.HumanResources.Entities)
        ' Stub entities carry only the key; setting their state to Deleted attaches them, so the
        ' commit deletes by key without loading the rows first.
        Dim deletedEmployeeGroups = _deleted.Select(Function(uid) New Lorvator.DataModels.HumanResources.FST_Mitarbeitergruppen With {.MitarbeitergruppeUID = uid}).ToList

        For Each group In deletedEmployeeGroups
            context.Entry(group).State = Data.Entity.EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewCompanyEmployeeGroups(context As Lorvator.DataModels.HumanResources.Entities)
        Dim newTblEmployeeGroups = _added.Select(Function(a) New Lorvator.DataModels.HumanResources.FST_Mitarbeitergruppen With {
                                                    .MitarbeitergruppeUID = a.EmployeeGroupUID,
                                                    .MitarbeitergruppeId = a.Id,
                                                    .Bezeichnung = a.Title,
                                                    .Kürzel = a.ShortName,
                                                    .SortId = a.SortId,
                                                    .Farbe = a.Color,
                                                    .Storno = a.Storno
                                                    })
        ' The projection is lazy and is enumerated here, so it takes each group's values as they
        ' are at save time.
        context.FST_MitarbeitergruppenSet.AddRange(newTblEmployeeGroups)
    End Sub

    Public Function GetEmployeeGroups() As IEnumerable(Of EmployeeGroup) Implements ICompanyEmployeeGroupRepository.GetEmployeeGroups
        Using context = _contextFactory.Invoke.SetAsReadOnly
            ' Deleted UIDs are included as well, so the query below leaves out every row that is
            ' pending in any way; for example, a changed group with UID X comes back as the
            ' in-memory instance, not as database row X.
            Dim changedOrAddedUIDs = _changed.Union(_added).Select(Function(g) g.EmployeeGroupUID).Union(_deleted).ToList

            Dim dbEmployeeGroups = context.FST_MitarbeitergruppenSet.Where(Function(g) Not changedOrAddedUIDs.Contains(g.MitarbeitergruppeUID)).
            Select(Function(g) New EmployeeGroup With {
                   .EmployeeGroupUID = g.MitarbeitergruppeUID,
                   .Id = g.MitarbeitergruppeId,
                   .Title = g.Bezeichnung,
                   .ShortName = g.Kürzel,
                   .SortId = g.SortId,
                   .Color = g.Farbe,
                   .Storno = g.Storno
                   }).ToList

            ' The result is built as a list here, so the pending sets are read when this method
            ' returns, not when it is enumerated.
            Return _changed.
                Union(_added).
                Union(dbEmployeeGroups).ToList
        End Using
    End Function
End Class
