' Stages surcharge group additions, edits and deletions in three in-memory sets and merges them
' with freshly queried rows whenever groups are read. The staged sets are then turned into entity
' operations on a context the caller supplies. SaveChanges only stages that work on the context;
' committing it and clearing the sets are left to the caller, as SettlementsUnitOfWork does.
Option Explicit On
Option Strict On

Imports System.Data.Entity
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements
Public Class SurchargeGroupsRepository
    Implements ISurchargeGroupsRepository

    Private _contextFactory As Func(Of HumanResources.Entities)

    ''' <summary>
    ''' Changed and new groups are held as objects, while deleted ones are held only by Id, since
    ''' removing a row needs nothing but its key.
    ''' </summary>
    Private _changedGroups As New HashSet(Of SurchargeGroup)

    Private _deletedGroups As New HashSet(Of Guid)

    Private _newGroups As New HashSet(Of SurchargeGroup)

    Public Sub New(contextFactory As Func(Of HumanResources.Entities))
        If contextFactory Is Nothing Then _
            Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Nothing and repeated additions are ignored.
    ''' </summary>
    Public Sub Add(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Add
        If group IsNot Nothing AndAlso Not _newGroups.Contains(group) Then _newGroups.Add(group)
    End Sub

    ''' <summary>
    ''' A group still pending as new is simply dropped, so it never reaches the database. Any other
    ''' group has its Id queued for removal. In both cases its pending edit is discarded, and
    ''' deleting the same group twice does nothing.
    ''' </summary>
    Public Sub Delete(group As SurchargeGroup) Implements ISurchargeGroupsRepository.Delete
        If group IsNot Nothing AndAlso Not _deletedGroups.Contains(group.Id) Then
            If _newGroups.Contains(group) Then
                _newGroups.Remove(group)
            Else
                _deletedGroups.Add(group.Id)
            End If

            _changedGroups.Remove(group)
        End If
    End Sub

    ''' <summary>
    ''' New groups are skipped because SaveNewGroups already writes their current values.
    ''' </summary>
    Public Sub MarkAsChanged(group As SurchargeGroup) Implements ISurchargeGroupsRepository.MarkAsChanged
        If group IsNot Nothing AndAlso
           Not _changedGroups.Contains(group) AndAlso
           Not _newGroups.Contains(group) Then _changedGroups.Add(group)
    End Sub

    ''' <summary>
    ''' Example: database rows A, B and C, with B marked changed, C deleted and D new, yield A as
    ''' read from the database, then the in-memory B, then D.
    ''' </summary>
    Public Function GetCurrentGroups() As IList(Of SurchargeGroup) _
        Implements ISurchargeGroupsRepository.GetCurrentGroups

        Dim groups As List(Of SurchargeGroup) = GetDbGroups()

        groups.AddRange(_changedGroups)
        groups.AddRange(_newGroups)

        Return groups
    End Function

    Private Function GetDbGroups() As List(Of SurchargeGroup)
        Dim groups As List(Of SurchargeGroup)

        Using context = _contextFactory.Invoke
            ' Changed groups are excluded because GetCurrentGroups appends their in-memory
            ' versions, and deleted groups must not appear at all. Entity Framework turns Contains
            ' on this set into an IN filter.
            Dim allFetchedGroups = _changedGroups.Select(Function(x) x.Id).Union(_deletedGroups)

            groups = (From group In context.ZuschlagsgruppenSet
                Where Not allFetchedGroups.Contains(group.GruppeUID)
                Select New SurchargeGroup With {
                    .Id = group.GruppeUID,
                    .Name = group.Bezeichnung,
                    .Selection = CType(group.Selektion, ZuschlagsgruppenAuswahl),
                    .UsableModels = group.VerwendbareModelle
                }).ToList
        End Using

        Return groups
    End Function

    Public Sub ClearChanges() Implements ISurchargeGroupsRepository.ClearChanges
        _changedGroups.Clear()
        _deletedGroups.Clear()
        _newGroups.Clear()
    End Sub

    Public Sub SaveChanges(context As HumanResources.Entities)
        If _changedGroups.Count > 0 Then SaveChangedGroups(context)

        If _deletedGroups.Count > 0 Then SaveDeletedGroups(context)

        If _newGroups.Count > 0 Then SaveNewGroups(context)
    End Sub

    ''' <summary>
    ''' Loads the stored rows for the edited groups and copies the new values onto them, relying on
    ''' change tracking to mark them modified. A group whose row no longer exists is skipped without
    ''' error.
    ''' </summary>
    Private Sub SaveChangedGroups(context As HumanResources.Entities)
        Dim allFetchedGroups = _changedGroups.Select(Function(x) x.Id)

        Dim fetchedGroupsDictionary As Dictionary(Of Guid, Zuschlagsgruppen) _
            = (From group In context.ZuschlagsgruppenSet
            Where allFetchedGroups.Contains(group.GruppeUID)
            Select group).ToDictionary(Of Guid, Zuschlagsgruppen)(
                Function(group As Zuschlagsgruppen) As Guid
                    Return group.GruppeUID
                End Function,
                Function(group As Zuschlagsgruppen) As Zuschlagsgruppen
                    Return group
                End Function)

        Dim groupToEdit As Zuschlagsgruppen = Nothing

        For Each group In _changedGroups
            If fetchedGroupsDictionary.TryGetValue(group.Id, groupToEdit) Then
                groupToEdit.Bezeichnung = group.Name
                groupToEdit.Selektion = CInt(group.Selection)
                groupToEdit.VerwendbareModelle = group.UsableModels
            End If
        Next
    End Sub

    Private Sub SaveDeletedGroups(context As HumanResources.Entities)
        context.ZuschlagsgruppenSet.RemoveRange(
            (From group In context.ZuschlagsgruppenSet
             Where _deletedGroups.Contains(group.GruppeUID)).ToList)
    End Sub

    Private Sub SaveNewGroups(context As HumanResources.Entities)
        ' Select is lazy; AddRange enumerates it, creating one entity per pending new group.
        Dim groupsToAdd = _newGroups.Select(
            Function(group As SurchargeGroup) As Zuschlagsgruppen
                Return New Zuschlagsgruppen With {
                    .Bezeichnung = group.Name,
                    .GruppeUID = group.Id,
                    .Selektion = CInt(group.Selection),
                    .VerwendbareModelle = group.UsableModels
                }
            End Function)

        context.ZuschlagsgruppenSet.AddRange(groupsToAdd)
    End Sub

End Class
End Namespace
