' Stages address edits in memory and writes them to the database in one batch through an Entity
' Framework context. Add, Delete and MarkAsChanged record pending work in three sets. SaveChanges
' applies that work in order: updates, then deletes, then inserts. It then commits and clears the
' sets. The read methods merge pending in-memory addresses with database rows, so callers see
' unsaved edits before SaveChanges runs.
Imports Models.EmployeesAdministration.Employee
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity

Public Class EmployeeAddressRepository
    Implements IAddressRepository

    ''' <summary>
    ''' Called once per operation, so each save or read gets its own context that is disposed when
    ''' the operation ends.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)
    Private ReadOnly _changed As New HashSet(Of Address)
    ''' <summary>
    ''' Holds only keys, because deletion needs nothing but the key of the row.
    ''' </summary>
    Private ReadOnly _deleted As New HashSet(Of Guid)
    Private ReadOnly _added As New HashSet(Of Address)

    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(address As Address) Implements IAddressRepository.Add
        If address IsNot Nothing AndAlso Not _added.Contains(address) Then _added.Add(address)
    End Sub

    ''' <summary>
    ''' An address still pending as an add is only dropped from the add set, so it never reaches the
    ''' database. It is removed from the changed set in both cases so that no update is written for
    ''' a row that goes away.
    ''' </summary>
    Public Sub Delete(address As Address) Implements IAddressRepository.Delete
        If address Is Nothing Then Return

        If _added.Contains(address) Then
            _added.Remove(address)
        Else
            _deleted.Add(address.AddressUID)
        End If

        _changed.Remove(address)
    End Sub

    Public Sub MarkAsChanged(address As Address) Implements IAddressRepository.MarkAsChanged
        If address IsNot Nothing AndAlso Not _changed.Contains(address) Then _changed.Add(address)
    End Sub

    Public Sub ClearChanges() Implements IAddressRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements IAddressRepository.SaveChanges
        Using context = _contextFactory()
            ' Opening the connection explicitly keeps one connection open for all queries and the
            ' final save on this context.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Runs only after context.SaveChanges returns, so if saving throws, the pending sets
            ' remain and the save can be retried.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Applies the pending work to a context the caller owns. It neither commits nor clears the
    ''' sets; the caller does both.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChangedEmployeeAddresses(context)
        If _deleted.Count > 0 Then SaveDeletedEmployeeAddresses(context)
        If _added.Count > 0 Then SaveNewEmployeeAddresses(context)
    End Sub

    Private Sub SaveChangedEmployeeAddresses(context As Entities)
        ' Deferred query; the Contains below becomes an IN filter in the database query, so only
        ' the affected rows are loaded.
        Dim changedAddressesUIDs = From a In _changed Select a.AddressUID
        Dim dbChangedAddresses = (From x In context.AdressenSet
                                  Where changedAddressesUIDs.Contains(x.AdressUID)
                                  Select x).ToDictionary(Function(x) x.AdressUID, Function(x) x)
        Dim dbAddress As Lorvator.DataModels.HumanResources.Adressen = Nothing

        For Each address In _changed
            ' Changed addresses with no matching row are skipped without error. LinkTyp and
            ' LinkUID are not copied, so an update never moves an address to another owner.
            If dbChangedAddresses.TryGetValue(address.AddressUID, dbAddress) Then

                dbAddress.Strasse = address.Street
                dbAddress.Zusatz = address.Supplement
                dbAddress.PLZ = address.ZIP
                dbAddress.Ort = address.Town
                dbAddress.Land = address.CountryCode
                dbAddress.GültigVon = address.ValidFrom
                dbAddress.GültigBis = address.ValidUntil
                dbAddress.Sichtbarkeitslevel = address.VisibilityLevel
                dbAddress.IstStandard = address.IsStandard
            End If
        Next
    End Sub

    Private Sub SaveDeletedEmployeeAddresses(context As Entities)
        ' Builds stub entities carrying only the key, so rows are deleted without loading them
        ' first.
        Dim deletedAddresses = (From na In _deleted
                               Select New Lorvator.DataModels.HumanResources.Adressen With {.AdressUID = na}).ToList
        For Each na In deletedAddresses
            ' Setting the state attaches each stub. The delete is issued by the key when
            ' context.SaveChanges runs.
            context.Entry(na).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewEmployeeAddresses(context As Entities)
        Dim adrs = From na In _added
                   Select New Lorvator.DataModels.HumanResources.Adressen With {.AdressUID = na.AddressUID,
                                                            .LinkTyp = na.LinkTyp, .LinkUID = na.LinkUID, .Strasse = na.Street, .Zusatz = na.Supplement, .PLZ = na.ZIP, .Ort = na.Town,
                                                            .Land = na.CountryCode, .GültigVon = na.ValidFrom, .GültigBis = na.ValidUntil, .Sichtbarkeitslevel = na.VisibilityLevel, .IstStandard = na.IsStandard}
        ' AddRange enumerates the projection once, turning every pending address into a new row.
        context.AdressenSet.AddRange(adrs)
    End Sub

    Public Function GetEmployeeAddresses(employeeUID As Guid) As IEnumerable(Of Address) Implements Models.EmployeesAdministration.Employee.IAddressRepository.GetEmployeeAddresses
        Using context = _contextFactory().SetAsReadOnly()
            ' Pending changed and added addresses for this employee take priority over stored
            ' data. This part of the query is deferred, so it reflects the sets at the time the
            ' result is enumerated.
            Dim ergänzendeAdressen = From x In _changed.Union(_added)
                                     Where x.EmployeeUID = employeeUID
            ' Example: address X was loaded, edited and marked changed, while the database still
            ' holds the old X. Its key is excluded here, so only the edited X is returned. Deleted
            ' keys are excluded too, so deleted addresses disappear before saving.
            Dim excludeAddressUIDs = (From x In ergänzendeAdressen
                                      Select x.AddressUID).Union(_deleted).ToList

            ' Only database rows of link type Zugewiesen that are linked to the employee are read.
            ' Pending addresses are not filtered by link type.
            Dim resultQuery = From a In context.AdressenSet
                              Where a.LinkTyp = HumanResourcesEnums.AdressLinkTypen.Zugewiesen AndAlso
                                    a.LinkUID = employeeUID AndAlso
                                    Not excludeAddressUIDs.Contains(a.AdressUID)
                              Select New Address With {.AddressUID = a.AdressUID, .LinkTyp = CType(a.LinkTyp, HumanResourcesEnums.AdressLinkTypen),
                                                              .LinkUID = a.LinkUID.Value, .Street = a.Strasse, .Supplement = a.Zusatz, .ZIP = a.PLZ, .Town = a.Ort,
                                                              .CountryCode = CType(a.Land, HumanResourcesEnums.Ländercodes), .ValidFrom = a.GültigVon, .ValidUntil = a.GültigBis,
                                                              .VisibilityLevel = CType(a.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel), .IsStandard = a.IstStandard, .EmployeeUID = a.LinkUID.Value}

            'Für das Entfernen von Adressen, die als ergänzte Adressen im Repository vorhanden sind
            Return ergänzendeAdressen.Union(resultQuery.ToList)
        End Using
    End Function

    ''' <summary>
    ''' Clears the standard flag on every other default address and sets it on the target. Every
    ''' touched address is marked changed, so SaveChanges persists the switch. Example: A is the
    ''' default and B is the target. A becomes False, B becomes True, and the method returns True.
    ''' It returns False when none of the employee's addresses has the given key.
    ''' </summary>
    Public Function SetAsNewDefaultAddress(employeeUID As Guid, addressUID As Guid) As Boolean Implements Models.EmployeesAdministration.Employee.IAddressRepository.SetAsNewDefaultAddress
        Dim addresses = GetEmployeeAddresses(employeeUID).ToList
        Dim defaultChanged As Boolean = False

        For Each adr In addresses.Where(Function(x) x.IsStandard OrElse x.AddressUID = addressUID)
            adr.IsStandard = (adr.AddressUID = addressUID)
            defaultChanged = defaultChanged Or adr.IsStandard
            MarkAsChanged(adr)
        Next

        Return defaultChanged
    End Function

    Public Function GetAllAddresses() As IEnumerable(Of Address) Implements IAddressRepository.GetAllAddresses
        Using context = _contextFactory().SetAsReadOnly()

            ' Same merge as GetEmployeeAddresses, without the employee filter: all pending
            ' addresses replace their stored versions.
            Dim ergänzendeAdressen = From x In _changed.Union(_added)
                                     Select x
            Dim excludeAddressUIDs = (From x In ergänzendeAdressen
                                      Select x.AddressUID).Union(_deleted).ToList

            Dim resultQuery = From a In context.AdressenSet
                              Where a.LinkTyp = HumanResourcesEnums.AdressLinkTypen.Zugewiesen AndAlso
                                    Not excludeAddressUIDs.Contains(a.AdressUID)
                              Select New Address With {.AddressUID = a.AdressUID, .LinkTyp = CType(a.LinkTyp, HumanResourcesEnums.AdressLinkTypen),
                                                              .LinkUID = a.LinkUID.Value, .Street = a.Strasse, .Supplement = a.Zusatz, .ZIP = a.PLZ, .Town = a.Ort,
                                                              .CountryCode = CType(a.Land, HumanResourcesEnums.Ländercodes), .ValidFrom = a.GültigVon, .ValidUntil = a.GültigBis,
                                                              .VisibilityLevel = CType(a.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel), .IsStandard = a.IstStandard, .EmployeeUID = a.LinkUID.Value}

            'Für das Entfernen von Adressen, die als ergänzte Adressen im Repository vorhanden sind
            Return ergänzendeAdressen.Union(resultQuery.ToList)
        End Using
    End Function

    ''' <summary>
    ''' Maps one database row to an Address, using LinkUID as the employee key. Reading
    ''' LinkUID.Value throws when LinkUID holds no value.
    ''' </summary>
    Public Shared Function GetAddress(dbAddress As Lorvator.DataModels.HumanResources.Adressen) As Address
        Return New Address With {.AddressUID = dbAddress.AdressUID, .LinkTyp = CType(dbAddress.LinkTyp, HumanResourcesEnums.AdressLinkTypen), .LinkUID = dbAddress.LinkUID.Value, .Street = dbAddress.Strasse, .Supplement = dbAddress.Zusatz, .ZIP = dbAddress.PLZ, .Town = dbAddress.Ort,
                                .CountryCode = CType(dbAddress.Land, HumanResourcesEnums.Ländercodes), .ValidFrom = dbAddress.GültigVon, .ValidUntil = dbAddress.GültigBis,
                                .VisibilityLevel = CType(dbAddress.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel), .IsStandard = dbAddress.IstStandard, .EmployeeUID = dbAddress.LinkUID.Value}
    End Function
End Class
