' Keeps added, edited and deleted employee sort groups in memory and writes them to the database
' only when SaveChanges is called. Add, MarkAsChanged and Delete only update three pending sets.
' SaveChanges opens a fresh context, stages edits, then deletions, then inserts, commits once and
' clears the sets. GetEmployeeSortGroups merges the pending objects with stored rows, so callers
' see their unsaved work. Deletions are tracked by UID only, while the other two sets hold the
' group objects.
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Company
Imports Models
Imports System.Data.Entity

Public Class CompanyEmployeeSortGroupRepository
    Implements ICompanyEmployeeSortGroupRepository

    Private _contextFactory As Func(Of Entities)
    Private _changed As New HashSet(Of EmployeeSortGroup)
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of EmployeeSortGroup)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If
        _contextFactory = contextFactory
    End Sub

#Region "EmployeeSortGroupRepository"

    Public Sub Add(employeeSortGroup As EmployeeSortGroup) Implements ICompanyEmployeeSortGroupRepository.Add
        If employeeSortGroup IsNot Nothing AndAlso Not _added.Contains(employeeSortGroup) Then
            _added.Add(employeeSortGroup)
        End If
    End Sub

    ''' <summary>
    ''' A group still pending as new is simply dropped from _added, so no delete is sent for a row
    ''' that was never inserted. Otherwise its UID is queued. Any pending edit to the group is
    ''' discarded in both cases.
    ''' </summary>
    Public Sub Delete(employeeSortGroup As EmployeeSortGroup) Implements ICompanyEmployeeSortGroupRepository.Delete
        If employeeSortGroup IsNot Nothing Then
            If _added.Contains(employeeSortGroup) Then
                _added.Remove(employeeSortGroup)
            Else
                _deleted.Add(employeeSortGroup.EmployeeSortGroupUID)
            End If
            _changed.Remove(employeeSortGroup)
        End If
    End Sub

    Public Sub MarkAsChanged(employeeSortGroup As EmployeeSortGroup) Implements ICompanyEmployeeSortGroupRepository.MarkAsChanged
        If employeeSortGroup IsNot Nothing AndAlso Not _changed.Contains(employeeSortGroup) Then
            _changed.Add(employeeSortGroup)
        End If
    End Sub
    ''' <summary>
    ''' Discards all pending work without touching the database. SaveChanges also calls this after a
    ''' successful commit.
    ''' </summary>
    Public Sub ClearChanges() Implements ICompanyEmployeeSortGroupRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements ICompanyEmployeeSortGroupRepository.SaveChanges
        ' If staging or context.SaveChanges throws, ClearChanges is skipped, so the pending sets
        ' survive for a retry.
        Using context = _contextFactory.Invoke()
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending work into a caller-supplied context but neither commits nor clears the
    ''' sets. A caller using this directly must commit the context and then call ClearChanges, or
    ''' the same work is staged again later.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then
            SaveChangedCompanyEmployeeSortGroups(context)
        End If
        If _deleted.Count > 0 Then
            SaveDeletedCompanyEmployeeSortGroups(context)
        End If
        If _added.Count > 0 Then
            SaveNewCompanyEmployeeSortGroups(context)
        End If
    End Sub

    Private Sub SaveChangedCompanyEmployeeSortGroups(context As Entities)
        Dim changedIDs = From g In _changed Select g.EmployeeSortGroupUID
        ' Loads only the rows whose UID has a pending edit, keyed by UID. An edited group with no
        ' stored row is silently skipped by the loop.
        Dim EmployeeSortGroups = context.FST_MitarbeiterSortiergruppenSet.Where(Function(g) changedIDs.Contains(g.MitarbeiterSortiergruppeUID)).ToDictionary(Function(x) x.MitarbeiterSortiergruppeUID, Function(x) x)
        Dim existingEmployeeSortGroups As FST_MitarbeiterSortiergruppen = Nothing
        For Each EmployeeSortGroup As EmployeeSortGroup In _changed
            If EmployeeSortGroups.TryGetValue(EmployeeSortGroup.EmployeeSortGroupUID, existingEmployeeSortGroups) Then
                existingEmployeeSortGroups.Bezeichnung = EmployeeSortGroup.Title
                existingEmployeeSortGroups.Kürzel = EmployeeSortGroup.ShortName
                existingEmployeeSortGroups.SortId = EmployeeSortGroup.SortId
                existingEmployeeSortGroups.Farbe = EmployeeSortGroup.Color
                existingEmployeeSortGroups.Storno = EmployeeSortGroup.Storno
            End If
        Next
    End Sub

    Private Sub SaveDeletedCompanyEmployeeSortGroups(context As Entities)
        ' Stub entities carry only the key and are marked Deleted, so the delete is issued without
        ' first loading the rows.
        Dim EmployeeSortGroups = _deleted.Select(Function(d) New FST_MitarbeiterSortiergruppen() With {.MitarbeiterSortiergruppeUID = d}).ToList
        For Each EmployeeSortGroup In EmployeeSortGroups
            context.Entry(EmployeeSortGroup).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewCompanyEmployeeSortGroups(context As Entities)
        Dim EmployeeSortGroupEntities = From g In _added
                                   Select New FST_MitarbeiterSortiergruppen With {.MitarbeiterSortiergruppeUID = g.EmployeeSortGroupUID, .Bezeichnung = g.Title,
                                       .Kürzel = g.ShortName, .SortId = g.SortId, .Farbe = g.Color, .Storno = g.Storno}
        context.FST_MitarbeiterSortiergruppenSet.AddRange(EmployeeSortGroupEntities)
    End Sub

    Public Function GetEmployeeSortGroups() As IEnumerable(Of EmployeeSortGroup) Implements ICompanyEmployeeSortGroupRepository.GetEmployeeSortGroups
        Using context = _contextFactory.Invoke().SetAsReadOnly
            ' Any UID that is pending as changed, added or deleted is excluded from the query.
            ' Stored copies of edited groups are therefore replaced by their in-memory versions,
            ' and pending deletions already look gone.
            Dim excludedIDs As List(Of Guid) = _changed.Union(_added).Select(Function(EmployeeSortGroup) EmployeeSortGroup.EmployeeSortGroupUID).Union(_deleted).ToList
            Dim storedEntities = (From g In context.FST_MitarbeiterSortiergruppenSet
                                     Where Not excludedIDs.Contains(g.MitarbeiterSortiergruppeUID)
                                     Select New EmployeeSortGroup With {.EmployeeSortGroupUID = g.MitarbeiterSortiergruppeUID, .Title = g.Bezeichnung, .ShortName = g.Kürzel, .SortId = g.SortId,
                                        .Color = g.Farbe, .Storno = g.Storno}).ToList
            ' Pending objects come first, followed by the stored rows. Because of the exclusion
            ' above, no UID appears twice.
            Return _changed.Union(_added).Union(storedEntities).ToList
        End Using
    End Function

#End Region

End Class
