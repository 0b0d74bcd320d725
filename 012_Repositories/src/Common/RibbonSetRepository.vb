' Keeps a unit of work of ribbon-set edits on top of settings rows: Add, Delete and MarkAsChanged
' only record sets in three in-memory lists, and the read methods merge those pending edits with
' what is stored. The two delegates convert between a settings row and a RibbonSet in both
' directions. SaveChanges writes all pending edits in one context and then empties the lists, and
' ClearChanges drops them without writing.
Imports Lorvator.DataModels.HumanResources
Imports LiteDB
Imports Models.Common
Imports System.Linq.Expressions
Imports ViewModels

Namespace Common
Public Class [RibbonSetRepository]
    Implements IRibbonSetRepository

    ''' <summary>
    ''' Called once per operation, and each resulting context is disposed by its Using block, so no
    ''' context lives between calls.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _toRibbonSet As ToRibbonSetDelegate
    Private _toSetting As ToSettingDelegate

    Private _changedRibbonSets As New HashSet(Of RibbonSet)
    ''' <summary>
    ''' Holds SettingUID values, not RibbonSetUID values, because deletions are matched against the
    ''' settings row key.
    ''' </summary>
    Private _deletedRibbonSets As New HashSet(Of Guid)
    Private _newRibbonSets As New HashSet(Of RibbonSet)

    Public Sub New(contextFactory As Func(Of Entities), toRibbonSet As ToRibbonSetDelegate, toSetting As ToSettingDelegate)
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If
        If toRibbonSet Is Nothing Then
            Throw New ArgumentNullException("toRibbonSet")
        End If
        If toSetting Is Nothing Then
            Throw New ArgumentNullException("toSetting")
        End If

        _contextFactory = contextFactory
        _toRibbonSet = toRibbonSet
        _toSetting = toSetting
    End Sub

    Public Sub Add(ribbonSet As RibbonSet) Implements IRibbonSetRepository.Add
        If ribbonSet Is Nothing Then Return
        If _newRibbonSets.Contains(ribbonSet) = True Then Return

        _newRibbonSets.Add(ribbonSet)
    End Sub

    Public Sub Delete(ribbonSet As RibbonSet) Implements IRibbonSetRepository.Delete
        If ribbonSet Is Nothing Then Return

        ' A set that was added and never saved is just forgotten, so no row is written for it.
        If _newRibbonSets.Contains(ribbonSet) = True Then
            ' Wenn ein User-Ribbon-Set, neu im ViewModel hinzugefügt wurde und dann geöcht werden soll, dann wird es aus der 
            ' Liste der neuen Ribbons-Sets wieder entfernt
            _newRibbonSets.Remove(ribbonSet)
        Else
            _deletedRibbonSets.Add(ribbonSet.SettingUID)
        End If

        ' Drops any pending edit so that a deleted set is not written back.
        _changedRibbonSets.Remove(ribbonSet)
    End Sub

    Public Sub MarkAsChanged(ribbonSet As RibbonSet) Implements IRibbonSetRepository.MarkAsChanged
        If ribbonSet Is Nothing Then Return
        If _changedRibbonSets.Contains(ribbonSet) = True Then Return

        _changedRibbonSets.Add(ribbonSet)
    End Sub

    Public Function GetRibbonSet(id As Guid) As RibbonSet Implements IRibbonSetRepository.GetRibbonSet
        ' Pending edits win over stored data: changed sets are searched first, then new ones, then
        ' the store.
        Dim result = _changedRibbonSets.FirstOrDefault(Function(x) x.RibbonSetUID = id)

        If result Is Nothing Then
            result = _newRibbonSets.FirstOrDefault(Function(x) x.RibbonSetUID = id)
        End If

        If result Is Nothing Then
            Using context = _contextFactory()
                ' Guid.Empty for both filters loads the sets for every role and user before
                ' matching the id, and stored sets already queued for deletion are skipped.
                result = GetRibbonSets(context, Guid.Empty, Guid.Empty).FirstOrDefault(Function(x) x.RibbonSetUID = id AndAlso _deletedRibbonSets.Contains(x.SettingUID) = False)
            End Using
        End If

        Return result
    End Function

    Public Overloads Function GetRibbonSets(roleUID As Guid, UserUID As Guid) As IEnumerable(Of RibbonSet) Implements IRibbonSetRepository.GetRibbonSets
        Using context = _contextFactory()
            context.SetAsReadOnly()

            ' Stored sets that have a changed copy in memory are left out here, and the in-memory
            ' copy is appended below, so each changed set appears only once and with its edits.
            Dim deletedRibbonSets = _changedRibbonSets.Select(Function(x) x.RibbonSetUID)

            Dim result As List(Of RibbonSet) = GetRibbonSets(context, roleUID, UserUID).Where(Function(x) deletedRibbonSets.Contains(x.RibbonSetUID) = False AndAlso _deletedRibbonSets.Contains(x.SettingUID) = False).ToList

            ' Pending sets are appended after the sorted stored ones and are not filtered by role
            ' or user.
            Dim newColl = _changedRibbonSets.Union(_newRibbonSets).Where(Function(x) _deletedRibbonSets.Contains(x.SettingUID) = False)
            result.AddRange(newColl)

            Return result
        End Using
    End Function

    Public Overloads Function GetRibbonSets(context As Entities, roleUID As Guid, userUID As Guid) As List(Of RibbonSet)
        ' Only settings rows with LinkTyp 30 are read, and they are filtered in memory after
        ' conversion.
        Return (From x In context.EinstellungenSet.Where(Function(s) s.LinkTyp = 30).ToList
                Let r = _toRibbonSet(x)
                Let allRoles = r.RoleUID = Guid.Empty Or roleUID = Guid.Empty                                          ' Hole alle Einstellungen für alle Rollen, wenn in `roleUID` GUID.Empty übergeben wurde
                Let allUsers = r.UserUID = Guid.Empty Or userUID = Guid.Empty
                Where (allRoles OrElse r.RoleUID = roleUID) AndAlso (allUsers OrElse r.UserUID = userUID)
                Order By allRoles, allUsers Descending, r.SortId, r.Name
                Select r).ToList
    End Function

    Public Sub ClearChanges() Implements IRibbonSetRepository.ClearChanges
        _changedRibbonSets.Clear()
        _deletedRibbonSets.Clear()
        _newRibbonSets.Clear()
    End Sub

    Public Sub SaveChanges() Implements IRibbonSetRepository.SaveChanges
        ' Returns early with nothing pending, so no context or connection is opened.
        If _changedRibbonSets.Count = 0 AndAlso _deletedRibbonSets.Count = 0 AndAlso _newRibbonSets.Count = 0 Then Return

        Using context = _contextFactory()
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()

            ' Reached only if context.SaveChanges did not throw, so a failed save keeps the
            ' pending edits for another try.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Only stages the edits in the given context. The caller must call SaveChanges on that context
    ''' and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedRibbonSets.Count > 0 Then SaveChangedRibbonSets(context)
        If _deletedRibbonSets.Count > 0 Then SaveDeletedRibbonSets(context)
        If _newRibbonSets.Count > 0 Then SaveNewRibbonSets(context)
    End Sub

    Private Sub SaveChangedRibbonSets(context As Entities)
        Dim allSettingUIDs = _changedRibbonSets.Select(Function(x) x.SettingUID)

        Dim dic = context.EinstellungenSet.Where(Function(x) allSettingUIDs.Contains(x.EinstellungUID)).
            ToDictionary(Function(x) x.EinstellungUID, Function(x) x)

        For Each ribbonSet In _changedRibbonSets
            Dim setting As Einstellungen = Nothing
            ' A changed set whose row is no longer stored is skipped silently.
            If dic.TryGetValue(ribbonSet.SettingUID, setting) = False Then
                Continue For
            End If

            setting.Wert = _toSetting(ribbonSet)
        Next
    End Sub

    Private Sub SaveDeletedRibbonSets(context As Entities)
        context.EinstellungenSet.RemoveRange(context.EinstellungenSet.Where(Function(x) _deletedRibbonSets.Contains(x.EinstellungUID)).ToList)

        ' Die StandardRibbonOfficeUID auf Null setzen
        Dim fstBenutzerColl = context.FST_BenutzerSet.
            Where(Function(x) x.StandardRibbonOfficeUID <> Nothing AndAlso _deletedRibbonSets.Contains(x.StandardRibbonOfficeUID.Value)).
            ToList
        For Each item In fstBenutzerColl
            item.StandardRibbonOfficeUID = Nothing
        Next
    End Sub

    Private Sub SaveNewRibbonSets(context As Entities)
        ' New rows are keyed by SettingUID and linked through LinkUID to RibbonSetUID. The lazy
        ' Select runs when AddRange enumerates it.
        Dim settings = _newRibbonSets.Select(
            Function(x) New Einstellungen() With {
                .EinstellungUID = x.SettingUID,
                .LinkTyp = 30,
                .LinkUID = x.RibbonSetUID,
                .Wert = _toSetting(x)
            }
        )

        context.EinstellungenSet.AddRange(settings)
    End Sub

    Public Delegate Function ToRibbonSetDelegate(settings As Einstellungen) As RibbonSet
    Public Delegate Function ToSettingDelegate(ribbonSet As RibbonSet) As String
End Class
End Namespace
