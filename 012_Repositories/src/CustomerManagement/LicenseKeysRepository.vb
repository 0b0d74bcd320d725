' Keeps pending edits to license keys in memory and writes them to the Entities database in one
' batch. Add, Delete and MarkAsChanged only record keys in two sets. The read methods merge those
' pending keys over the rows built by GetKeys. SaveChanges copies changed keys onto tracked rows,
' inserts new ones, commits, and then empties both sets.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
Public Class LicenseKeysRepository
    Implements ILicenseKeysRepository

    ''' <summary>
    ''' Each call to this factory gives a fresh context, which each method disposes itself, so no
    ''' context outlives a single operation.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Keys already in the database that have pending edits, including soft deletes.
    ''' </summary>
    Private ReadOnly _changedKeys As New HashSet(Of LicenseKey)
    ''' <summary>
    ''' Keys not yet in the database; SaveNewKeys inserts them.
    ''' </summary>
    Private ReadOnly _newKeys As New HashSet(Of LicenseKey)


    Public Sub New(contextFactory As Func(Of Entities))
        If (contextFactory Is Nothing) Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
    End Sub

    Public Sub Add(key As LicenseKey) Implements ILicenseKeysRepository.Add
        If (key Is Nothing) Then Return
        If _newKeys.Contains(key) Then Return

        _newKeys.Add(key)
    End Sub

    ''' <summary>
    ''' A key that is still only pending is dropped from both sets, so it is never written. Any
    ''' other key is soft-deleted by setting IsDeleted and saving it as a change.
    ''' </summary>
    Public Sub Delete(key As LicenseKey) Implements ILicenseKeysRepository.Delete
        If (key Is Nothing) Then Return

        If (_newKeys.Contains(key)) Then
            _newKeys.Remove(key)
            _changedKeys.Remove(key)
            Return
        End If

        key.IsDeleted = True
        MarkAsChanged(key)
    End Sub

    Public Sub MarkAsChanged(key As LicenseKey) Implements ILicenseKeysRepository.MarkAsChanged
        If (key Is Nothing) Then Return
        If _changedKeys.Contains(key) Then Return

        _changedKeys.Add(key)
    End Sub


    ''' <summary>
    ''' Pending keys take priority over the stored row. Only when no pending key has this id is the
    ''' database queried.
    ''' </summary>
    Public Function GetKey(id As Guid) As LicenseKey Implements ILicenseKeysRepository.GetKey

        Dim result = _changedKeys.
            Union(_newKeys).
            Where(Function(x) x.LicenseKeyUID = id).
            FirstOrDefault()

        If (result IsNot Nothing) Then
            Return result
        End If


        Using context As Entities = _contextFactory.Invoke
            Return GetKeys(context).FirstOrDefault(Function(x) x.LicenseKeyUID = id)
        End Using
    End Function

    Public Function GetCustomerKeys(customerId As Guid) As IEnumerable(Of LicenseKey) Implements ILicenseKeysRepository.GetCustomerKeys
        Using context As Entities = _contextFactory.Invoke

            context.SetAsReadOnly

            ' Database rows whose id has a pending version are left out, so the in-memory copy
            ' replaces them. For example, if the database holds A and B, A is pending with
            ' IsDeleted set, and C is new, the result is B and C.
            Dim changedIds = (From x In _changedKeys
                              Select x.LicenseKeyUID)


            Dim dbKeys = GetKeys(context).
                             Where(Function(x) x.CustomerUID = customerId AndAlso
                                               Not changedIds.Contains(x.LicenseKeyUID) AndAlso
                                               Not x.IsDeleted).
                             ToList()

            ' This in-memory part is deferred, so it is evaluated only when the caller enumerates
            ' the result. That happens after the context is disposed, and it sees the sets as they
            ' are then.
            Dim changedKeys = _changedKeys.Union(_newKeys).
                                          Where(Function(x) x.CustomerUID = customerId AndAlso
                                                            Not x.IsDeleted)
            Return dbKeys.Union(changedKeys)
        End Using
    End Function

    ''' <summary>
    ''' The inner joins drop any key whose ErstellerUID has no match in ADR_BeschäftigungenSet, or
    ''' whose employment has no matching ADRSet row. CreatorName comes only from that join.
    ''' </summary>
    Private Function GetKeys(context As Entities) As IQueryable(Of LicenseKey)
        Return From key In context.LizenzschlüsselSet
               Join empl In context.ADR_BeschäftigungenSet On key.ErstellerUID Equals empl.BeschäftigungUID
               Join emp In context.ADRSet On empl.MitarbeiterUID Equals emp.MitarbeiterUID
               Select New LicenseKey With {
                   .CreatorName = emp.Rufname,
                   .CreatorUID = key.ErstellerUID,
                   .CustomerUID = key.KundeUID,
                   .GroupUID = key.GruppeUID,
                   .Id = key.ID,
                   .IsDeleted = key.Storno,
                   .LicenseKeyUID = key.LizenzschlüsselUID,
                   .Name = key.Bezeichnung,
                   .Note = key.Notiz,
                   .StateUID = key.StatusUID,
                   .TypeUID = key.TypUID,
                   .ValidFrom = key.Von,
                   .ValidTo = key.Bis
               }
    End Function


    Public Sub ClearChanges() Implements ILicenseKeysRepository.ClearChanges
        _changedKeys.Clear()
        _newKeys.Clear()
    End Sub

    Public Sub SaveChanges() Implements ILicenseKeysRepository.SaveChanges
        ' The connection is opened once, so the lookup query in SaveChangedKeys and the final
        ' write share it.
        Using context = _contextFactory.Invoke
            context.Database.Connection.Open

            SaveChanges(context)

            context.SaveChanges
            ' The sets are cleared only after the commit succeeds. If the commit throws, the
            ' pending keys are kept.
            ClearChanges()
        End Using
    End Sub
    ''' <summary>
    ''' Stages changes into a context the caller supplies, without committing or clearing. The
    ''' caller must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If (_changedKeys.Count > 0) Then
            SaveChangedKeys(context)
        End If

        If (_newKeys.Count > 0) Then
            SaveNewKeys(context)
        End If
    End Sub

    Private Sub SaveChangedKeys(context As Entities)
        Dim changedKeyUIDs = (From x In _changedKeys
                              Select x.LicenseKeyUID)

        ' Loads the tracked rows for every changed id in one query, so the assignments below
        ' become updates.
        Dim changedKeys = (From x In context.LizenzschlüsselSet
                           Where changedKeyUIDs.Contains(x.LizenzschlüsselUID)).
            ToDictionary(Function(x) x.LizenzschlüsselUID, Function(x) x)

        Dim dbKey As Lizenzschlüssel = Nothing
        For Each key In _changedKeys

            ' A changed key with no stored row is skipped and is not inserted.
            If (changedKeys.TryGetValue(key.LicenseKeyUID, dbKey)) Then

                dbKey.Bezeichnung = key.Name
                dbKey.Bis = key.ValidTo
                dbKey.ErstellerUID = key.CreatorUID
                dbKey.GruppeUID = key.GroupUID
                dbKey.ID = key.Id
                dbKey.KundeUID = key.CustomerUID
                dbKey.LizenzschlüsselUID = key.LicenseKeyUID
                dbKey.Notiz = key.Note
                dbKey.StatusUID = key.StateUID
                dbKey.Storno = key.IsDeleted
                dbKey.TypUID = key.TypeUID
                dbKey.Von = key.ValidFrom

            End If
        Next
    End Sub
    Private Sub SaveNewKeys(context As Entities)
        Dim newKeys As IEnumerable(Of Lizenzschlüssel) =
            From x In _newKeys
            Select New Lizenzschlüssel With {
                .Bezeichnung = x.Name,
                .Bis = x.ValidTo,
                .ErstellerUID = x.CreatorUID,
                .GruppeUID = x.GroupUID,
                .ID = x.Id,
                .KundeUID = x.CustomerUID,
                .LizenzschlüsselUID = x.LicenseKeyUID,
                .Notiz = x.Note,
                .StatusUID = x.StateUID,
                .Storno = x.IsDeleted,
                .TypUID = x.TypeUID,
                .Von = x.ValidFrom
            }

        ' Enumerating the projection here creates one new Lizenzschlüssel per pending key and
        ' queues each one for insert.
        context.LizenzschlüsselSet.AddRange(newKeys)
    End Sub

End Class
End Namespace
