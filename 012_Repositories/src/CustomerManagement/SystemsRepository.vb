' Keeps an in-memory unit of work over customer systems: Add, MarkAsChanged and Delete only record
' intent in three pending sets, and reads merge those sets over the stored SystemInfo rows so
' callers see unsaved edits. SaveChanges turns the pending sets into entity changes on a fresh
' context in a fixed order (updates, deletes, inserts), commits them, then empties the sets. The
' factory is invoked once per read or save, and each context is disposed before the method
' returns, so no context outlives a call.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
Public Class SystemsRepository
    Implements ISystemsRepository

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        _contextFactory = contextFactory
    End Sub

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Pending edits. A system can sit here and in _newSystems at once if a new system is also
    ''' marked changed.
    ''' </summary>
    Private _changedSystems As HashSet(Of CustomerSystem) = New HashSet(Of CustomerSystem)
    ''' <summary>
    ''' Only ids are kept, since the stored rows are looked up again when saving.
    ''' </summary>
    Private _deletedSystems As HashSet(Of Guid) = New HashSet(Of Guid)
    Private _newSystems As HashSet(Of CustomerSystem) = New HashSet(Of CustomerSystem)

    Public Sub Add(system As CustomerSystem) Implements ISystemsRepository.Add
        If system Is Nothing OrElse _newSystems.Contains(system) Then Exit Sub

        _newSystems.Add(system)
    End Sub

    Public Sub Delete(system As CustomerSystem) Implements ISystemsRepository.Delete
        If system Is Nothing Then Exit Sub

        ' A system that was never saved is just dropped from the pending inserts, so no delete is
        ' issued for it.
        If _newSystems.Contains(system) Then
            _newSystems.Remove(system)
        Else
            _deletedSystems.Add(system.SystemUID)
        End If

        ' Removing it here keeps its edits from being written and stops GetSystem from returning
        ' it.
        _changedSystems.Remove(system)
    End Sub

    Public Sub MarkAsChanged(system As CustomerSystem) Implements ISystemsRepository.MarkAsChanged
        If system Is Nothing OrElse _changedSystems.Contains(system) Then Exit Sub

        _changedSystems.Add(system)
    End Sub

    Public Function GetSystem(id As Guid) As CustomerSystem Implements ISystemsRepository.GetSystem
        ' Pending objects win over the stored row, so a caller gets its own unsaved edits back; a
        ' deleted id yields Nothing without querying.
        Dim system = _changedSystems.FirstOrDefault(Function(x) x.SystemUID = id)
        If system Is Nothing Then
            system = _newSystems.FirstOrDefault(Function(x) x.SystemUID = id)
        End If

        If system Is Nothing AndAlso Not _deletedSystems.Contains(id) Then
            Using context = _contextFactory.Invoke
                Return GetSystems(context).FirstOrDefault(Function(x) x.SystemUID = id)
            End Using
        End If

        Return system
    End Function

    Public Function GetCustomerSystems(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSystem) _
        Implements ISystemsRepository.GetCustomerSystems
        If customerIds Is Nothing Then Return {}

        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()

            ' Stored rows for changed ids are also excluded because the in-memory versions are
            ' appended below in their place. Example: stored A and B, A deleted, B changed, C new.
            ' The query returns nothing, and the union then adds B and C.
            Dim deletedIds = _changedSystems.Select(Function(x) x.SystemUID).Union(_deletedSystems)
            Dim retValue = GetSystems(context).
                Where(Function(x) customerIds.Contains(x.CustomerUID) AndAlso Not deletedIds.Contains(x.SystemUID)).
                ToList()

            ' Union yields a system that is both new and changed only once.
            Dim newSystems = _changedSystems.Union(_newSystems).
                Where(Function(x) customerIds.Contains(x.CustomerUID) AndAlso Not _deletedSystems.Contains(x.SystemUID))
            retValue.AddRange(newSystems)

            Return retValue
        End Using
    End Function

    ''' <summary>
    ''' The stored rows as models, the reverse of the save mapping; the query runs when the caller
    ''' enumerates it.
    ''' </summary>
    Private Shared Function GetSystems(context As Entities) As IQueryable(Of CustomerSystem)
        Return context.SystemInfosSet.Select(Function(x) New CustomerSystem With {
            .AddressUID = x.BetriebUID, .Name = x.Bezeichnung, .ValidTo = x.Ende, .SysId = x.GLSysId,
            .CustomerUID = x.KundeUID, .Note = x.Notiz, .SortId = x.SortId, .ValidFrom = x.Start,
            .StateUID = x.StatusUID, .Info = x.SystemInfoNotiz, .SystemUID = x.SystemUID, .Type = x.Art,
            .OS = x.OS, .TerminalServerType = x.TerminalServerTyp})
    End Function

    Public Sub ClearChanges() Implements ISystemsRepository.ClearChanges
        _changedSystems.Clear()
        _deletedSystems.Clear()
        _newSystems.Clear()
    End Sub

    Public Sub SaveChanges() Implements ISystemsRepository.SaveChanges
        Using context = _contextFactory.Invoke
            ' Opening the connection explicitly lets the lookups in the save passes and the final
            ' commit share one connection instead of one per command.
            context.Database.Connection.Open()

            SaveChanges(context)
            context.SaveChanges()

            ' Runs only after the commit succeeds; if SaveChanges throws, the pending sets survive
            ' for another attempt.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending work into a caller's context. It neither commits nor clears, so the
    ''' caller must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedSystems.Count > 0 Then SaveChangedSystems(context)

        If _deletedSystems.Count > 0 Then SaveDeletedSystems(context)

        If _newSystems.Count > 0 Then SaveNewSystems(context)
    End Sub

    Private Sub SaveChangedSystems(context As Entities)
        Dim changedIds = _changedSystems.Select(Function(x) x.SystemUID)
        ' The rows are loaded and tracked in one query, so the field assignments below become
        ' updates when the context is saved.
        Dim systemInfos = context.SystemInfosSet.
            Where(Function(x) changedIds.Contains(x.SystemUID)).
            ToDictionary(Function(x) x.SystemUID,
                         Function(x) x)

        Dim systemInfo As SystemInfo = Nothing
        For Each system As CustomerSystem In _changedSystems
            ' A changed system with no stored row is skipped. A new system that was also marked
            ' changed is instead inserted with its current values by SaveNewSystems.
            If Not systemInfos.TryGetValue(system.SystemUID, systemInfo) Then Continue For

            systemInfo.Art = CInt(system.Type)
            systemInfo.BetriebUID = system.AddressUID
            systemInfo.Bezeichnung = system.Name
            systemInfo.Ende = system.ValidTo
            systemInfo.GLSysId = system.SysId
            systemInfo.KundeUID = system.CustomerUID
            systemInfo.Notiz = system.Note
            systemInfo.OS = CInt(system.OS)
            systemInfo.SortId = system.SortId
            systemInfo.Start = system.ValidFrom
            systemInfo.StatusUID = system.StateUID
            systemInfo.SystemInfoNotiz = system.Info
            systemInfo.SystemUID = system.SystemUID
            systemInfo.TerminalServerTyp = CInt(system.TerminalServerType)
        Next
    End Sub

    Private Sub SaveDeletedSystems(context As Entities)
        ' RemoveRange needs loaded entities; ids without a stored row simply match nothing.
        Dim deletedSystems = context.SystemInfosSet.
            Where(Function(x) _deletedSystems.Contains(x.SystemUID)).
            ToList()

        context.SystemInfosSet.RemoveRange(deletedSystems)
    End Sub

    Private Sub SaveNewSystems(context As Entities)
        ' The projection is lazy. AddRange enumerates it and creates one SystemInfo per pending
        ' system, converting the enum-like fields to Integer, as in the update pass.
        Dim newSystems = _newSystems.Select(Function(x) New SystemInfo With {
                                                .Art = CInt(x.Type),
                                                .BetriebUID = x.AddressUID,
                                                .Bezeichnung = x.Name,
                                                .Ende = x.ValidTo,
                                                .GLSysId = x.SysId,
                                                .KundeUID = x.CustomerUID,
                                                .Notiz = x.Note,
                                                .OS = CInt(x.OS),
                                                .SortId = x.SortId,
                                                .Start = x.ValidFrom,
                                                .StatusUID = x.StateUID,
                                                .SystemInfoNotiz = x.Info,
                                                .SystemUID = x.SystemUID,
                                                .TerminalServerTyp = CInt(x.TerminalServerType)
                                            })

        context.SystemInfosSet.AddRange(newSystems)
    End Sub

End Class
End Namespace
