' Keeps unsaved additions, removals and edits of customer project members in memory and writes
' them to the human-resources database on demand. Add, Remove and MarkAsChanged only record each
' change in one of three sets. GetProjectMember merges those sets over the stored rows, so callers
' see pending changes before they are saved. SaveChanges turns the sets into updates, deletes and
' inserts on one context, then empties the sets. Each public read or save opens its own context
' from the factory passed in.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro

Namespace Solrotro
Public Class CustomerProjectMemberRepository
    Implements ICustomerProjectMemberRepository

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(ContextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException("ContextFactory")

        _contextFactory = ContextFactory
    End Sub

    ''' <summary>
    ''' Pending state: new members to insert, assignment ids of stored rows to delete, and members
    ''' whose values should overwrite their stored rows.
    ''' </summary>
    Private _newMember As New HashSet(Of CustomerProjectMember)
    Private _deletedMember As New HashSet(Of Guid)
    Private _changedMember As New HashSet(Of CustomerProjectMember)

    Public Sub Add(member As CustomerProjectMember) Implements ICustomerProjectMemberRepository.Add
        If member IsNot Nothing AndAlso Not _newMember.Contains(member) Then _newMember.Add(member)
    End Sub

    Public Sub Remove(member As CustomerProjectMember) Implements ICustomerProjectMemberRepository.Remove
        If member Is Nothing Then Exit Sub
        ' A member that was only added and never saved is simply forgotten, so Add then Remove
        ' leaves nothing to write; any other member is queued for deletion by its assignment id.
        If _newMember.Contains(member) Then
            _newMember.Remove(member)
        Else
            _deletedMember.Add(member.AssignmentUID)
        End If
        ' Dropping the pending edit keeps a removed member from being updated on save or returned
        ' by GetProjectMember.
        _changedMember.Remove(member)
    End Sub

    ''' <summary>
    ''' New members are skipped because their insert already carries their current values.
    ''' </summary>
    Public Sub MarkAsChanged(member As CustomerProjectMember) Implements ICustomerProjectMemberRepository.MarkAsChanged
        If member IsNot Nothing AndAlso Not _newMember.Contains(member) AndAlso Not _changedMember.Contains(member) Then _
            _changedMember.Add(member)
    End Sub

    Public Function GetProjectMember(projectId As Guid) As IEnumerable(Of CustomerProjectMember) Implements ICustomerProjectMemberRepository.GetProjectMember
        Return GetProjectMember({projectId})
    End Function

    ''' <summary>
    ''' The members of the projects with the employee's name, short name and photo; the unsaved
    ''' ones in place of their stored rows.
    ''' </summary>
    Public Function GetProjectMember(projectIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerProjectMember) Implements ICustomerProjectMemberRepository.GetProjectMember
        Dim ids = projectIds.ToList()
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' Stored rows with a pending edit or delete are left out of the query. Edited ones are
            ' added back from memory below, and deleted ones are not returned at all.
            Dim pending = _changedMember.Select(Function(x) x.AssignmentUID).Union(_deletedMember).ToList()
            Dim result = (From x In context.KundenprojektteilnehmerSet
                          Where ids.Contains(x.ProjektUID) AndAlso Not pending.Contains(x.ProjektbearbeiterUID)
                          Group Join e In context.ADR_BeschäftigungenSet On x.BeschäftigungUID Equals e.BeschäftigungUID Into employments = Group
                          From employment In employments.DefaultIfEmpty()
                          Order By x.SortId
                          Select New CustomerProjectMember With {.AssignmentUID = x.ProjektbearbeiterUID, .CustomerProjectUID = x.ProjektUID,
                              .EmploymentUID = x.BeschäftigungUID, .EmploymentLong = employment.ADR.Rufname, .EmploymentShort = employment.ADR.Kürzel,
                              .EmploymentImage = employment.ADR.ADR_Fotos.FotoKlein, .MemberFunction = x.Funktion, .SortId = x.SortId}).ToList()
            ' In-memory members are appended after the rows ordered by SortId, not sorted into
            ' them. For example, stored A and B for a project, with B edited and C added, gives A,
            ' then B and C.
            result.AddRange(_changedMember.Union(_newMember).Where(Function(x) ids.Contains(x.CustomerProjectUID)))
            Return result
        End Using
    End Function

    Public Sub ClearChanges() Implements ICustomerProjectMemberRepository.ClearChanges
        _newMember.Clear()
        _deletedMember.Clear()
        _changedMember.Clear()
    End Sub

    Public Sub SaveChanges() Implements ICustomerProjectMemberRepository.SaveChanges
        Using context = _contextFactory.Invoke()
            context.Database.Connection.Open()
            ' Updates run first, then deletes, then inserts, and the single SaveChanges call below
            ' commits all of them.
            SaveChanges(context)
            context.SaveChanges()
            ' Reached only when the commit succeeds; if it throws, the pending sets remain.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending changes on a context the caller owns without committing or clearing them,
    ''' so the caller must call the context's SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedMember.Count > 0 Then SaveChangedMember(context)
        If _deletedMember.Count > 0 Then SaveDeletedMember(context)
        If _newMember.Count > 0 Then SaveNewMember(context)
    End Sub

    Private Sub SaveNewMember(context As Entities)
        context.KundenprojektteilnehmerSet.AddRange(_newMember.Select(Function(x) New Kundenprojektteilnehmer() With
            {
                .BeschäftigungUID = x.EmploymentUID,
                .Funktion = x.MemberFunction,
                .ProjektbearbeiterUID = x.AssignmentUID,
                .ProjektUID = x.CustomerProjectUID,
                .SortId = x.SortId
            }))
    End Sub

    Private Sub SaveDeletedMember(context As Entities)
        ' Queued ids that have no stored row remove nothing.
        context.KundenprojektteilnehmerSet.RemoveRange(context.KundenprojektteilnehmerSet.Where(
            Function(s) _deletedMember.Contains(s.ProjektbearbeiterUID)))
    End Sub

    Private Sub SaveChangedMember(context As Entities)
        Dim ids = _changedMember.Select(Function(x) x.AssignmentUID)
        ' Loads the stored rows for all edited members, keyed by assignment id. Members whose row
        ' is not found are skipped without error.
        Dim dictionary = context.KundenprojektteilnehmerSet.Where(Function(x) ids.Contains(x.ProjektbearbeiterUID)).ToDictionary(Function(s) s.ProjektbearbeiterUID, Function(s) s)
        Dim member As Kundenprojektteilnehmer = Nothing
        For Each member_ In _changedMember
            If dictionary.TryGetValue(member_.AssignmentUID, member) Then
                With member
                    .BeschäftigungUID = member_.EmploymentUID
                    .Funktion = member_.MemberFunction
                    .ProjektbearbeiterUID = member_.AssignmentUID
                    .ProjektUID = member_.CustomerProjectUID
                    .SortId = member_.SortId
                End With
            End If
        Next
    End Sub
End Class
End Namespace
