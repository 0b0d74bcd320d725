' Stages customer-address additions, edits and deletions in memory and maps them to and from
' Kundenbetriebe rows. Reads lay the pending sets over a projection of the database table. Nothing
' is written until SaveChanges, which opens a context from the factory, applies edits, then
' deletions, then inserts, commits, and clears the sets. The IDataComponent overload applies the
' same staged changes to a context the caller supplies, but neither commits nor clears. Each read
' or save creates and disposes its own context.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.CustomerManagement
Imports System.Data.Entity

Namespace CustomerManagement
    <RepositoryComponent>
    Public Class CustomerAddressesRepository
        Implements ICustomerAddressesRepository, IDataComponent

#Region "Constructor"
        ''' <summary>
        ''' The factory is called once per read or save, and this class disposes each context it
        ''' returns, so every call must yield a fresh context.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub
#End Region

#Region "Private fields"
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Duplicates are judged by CustomerAddress equality, so marking the same address twice
        ''' keeps one entry.
        ''' </summary>
        Private _changedAddresses As New HashSet(Of CustomerAddress)
        ''' <summary>
        ''' Deletions are held by id only, so they survive even if the caller drops the address
        ''' object.
        ''' </summary>
        Private _deletedAddresses As New HashSet(Of Guid)
        Private _newAddresses As New HashSet(Of CustomerAddress)
#End Region

#Region "ICustomerAddressesRepository Support"
        ''' <summary>
        ''' Null input is ignored, and adding the same address twice queues it once.
        ''' </summary>
        Public Sub Add(address As CustomerAddress) Implements ICustomerAddressesRepository.Add
            If address IsNot Nothing AndAlso Not _newAddresses.Contains(address) Then _newAddresses.Add(address)
        End Sub

        ''' <summary>
        ''' An address that was only queued as new is simply dropped, so it never reaches the
        ''' database. Either way any pending edit is discarded, so SaveChangedAddresses will not
        ''' update a row that is being removed.
        ''' </summary>
        Public Sub Delete(address As CustomerAddress) Implements ICustomerAddressesRepository.Delete
            If address IsNot Nothing Then
                If _newAddresses.Contains(address) Then
                    _newAddresses.Remove(address)
                Else
                    _deletedAddresses.Add(address.CustomerAddressUID)
                End If

                _changedAddresses.Remove(address)
            End If
        End Sub

        ''' <summary>
        ''' Null input is ignored; the address can also sit in the new set, and Union in
        ''' GetCustomerAddresses keeps it once.
        ''' </summary>
        Public Sub MarkAsChanged(address As CustomerAddress) Implements ICustomerAddressesRepository.MarkAsChanged
            If address IsNot Nothing AndAlso Not _changedAddresses.Contains(address) Then _changedAddresses.Add(address)
        End Sub

        Public Function GetAddress(id As Guid) As CustomerAddress Implements ICustomerAddressesRepository.GetAddress
            ' Pending edits win over pending additions, and both win over the database. The
            ' database is queried only when neither set holds the id and it is not queued for deletion.
            Dim address = _changedAddresses.FirstOrDefault(Function(x) x.CustomerAddressUID = id)
            If address Is Nothing Then address = _newAddresses.FirstOrDefault(Function(x) x.CustomerAddressUID = id)
            ' An id queued for deletion returns Nothing here even though its row still exists in
            ' the database.
            If address Is Nothing AndAlso Not _deletedAddresses.Contains(id) Then
                Using context = _contextFactory()
                    ' The filter is part of the query, so only the matching row is projected.
                    address = GetAddresses(context).FirstOrDefault(Function(x) x.CustomerAddressUID = id)
                End Using
            End If

            Return address
        End Function

        Public Function GetCustomerAddresses(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerAddress) Implements ICustomerAddressesRepository.GetCustomerAddresses
            ' A null id list yields an empty array rather than an exception.
            If customerIds Is Nothing Then Return New CustomerAddress() {}

            Using context = _contextFactory()
                ' Collects ids of edited as well as deleted addresses. Edited rows are left out of
                ' the database read so their in-memory versions, appended below, replace them
                ' instead of appearing twice.
                Dim deletedAddresses = _changedAddresses.Select(Function(x) x.CustomerAddressUID).Union(_deletedAddresses)
                ' ToList runs the query while the context is still open; the returned list no
                ' longer depends on it.
                Dim addresses = GetAddresses(context).Where(Function(x) Not deletedAddresses.Contains(x.CustomerAddressUID) AndAlso customerIds.Contains(x.CustomerUID)).ToList()

                ' Example: customer C has rows A and B, A was edited, B deleted, and N added. The
                ' read above returns nothing, and this line appends A and N. Union also keeps an
                ' address only once if it is in both the changed and new sets.
                addresses.AddRange(_changedAddresses.Union(_newAddresses).Where(Function(x) Not _deletedAddresses.Contains(x.CustomerAddressUID) AndAlso customerIds.Contains(x.CustomerUID)))

                Return addresses
            End Using
        End Function
#End Region

#Region "Private methods"
        ''' <summary>
        ''' Returns an unexecuted query that projects each row into a CustomerAddress, casting
        ''' Adresstyp to the enum. Callers add their filters and must run it before the context is
        ''' disposed.
        ''' </summary>
        Private Function GetAddresses(context As Entities) As IQueryable(Of CustomerAddress)
            Return context.KundenbetriebeSet.Select(Function(x) New CustomerAddress With
                        {
                        .Addition = x.Zusatz,
                        .CategoryUID = x.KategorieUID,
                        .City = x.Ort,
                        .Color = x.Farbe,
                        .CompanyUID = x.FirmaUID,
                        .CustomerAddressUID = x.BetriebUID,
                        .CustomerUID = x.KundeUID,
                        .Email = x.Email,
                        .GroupUID = x.GruppeUID,
                        .LeaderEmail = x.LeiterEmail,
                        .LeaderName = x.LeiterName,
                        .LeaderTelefone = x.LeiterTelefon,
                        .Name = x.Bezeichnung,
                        .Note = x.Notiz,
                        .OpeningTimes = x.Öffnungszeiten,
                        .PostCode = x.PLZ,
                        .ServiceTimes = x.Servicezeiten,
                        .Shortname = x.Kürzel,
                        .SortId = x.SortId,
                        .Street = x.Strasse,
                        .Telefone = x.Telefon,
                        .Type = CType(x.Adresstyp, HumanResourcesEnums.KundenAdresstypen),
                        .ValidFrom = x.GültigAb,
                        .ValidTo = x.GültigBis,
                        .Website = x.Webseite
                        })
        End Function
#End Region

#Region "IRepository Support"
        ''' <summary>
        ''' Discards staged work without touching the database. SaveChanges calls this only after
        ''' the commit succeeds, so an exception while saving leaves the sets intact.
        ''' </summary>
        Public Sub ClearChanges() Implements ICustomerAddressesRepository.ClearChanges, IRepository.ClearChanges
            _changedAddresses.Clear()
            _deletedAddresses.Clear()
            _newAddresses.Clear()
        End Sub

        Public Sub SaveChanges() Implements ICustomerAddressesRepository.SaveChanges, IRepository.SaveChanges
            Using context = _contextFactory()
                ' Opening the connection explicitly keeps one connection open for the whole block
                ' instead of one per query.
                context.Database.Connection.Open()
                SaveChanges(context)

                ' The staged updates, deletions and inserts reach the database only in this single
                ' call.
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub
#End Region

#Region "IDataComponent Support"
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' Applies the changes to the caller's shared context. The caller commits, and the sets
            ' stay filled until ClearChanges.
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Each step runs only when its set is non-empty, so an empty set issues no query.
            If _changedAddresses.Count > 0 Then SaveChangedAddresses(context)
            If _deletedAddresses.Count > 0 Then SaveDeletedAddresses(context)
            If _newAddresses.Count > 0 Then SaveNewAddresses(context)
        End Sub

        Private Sub SaveChangedAddresses(context As Entities)
            Dim addressIds = _changedAddresses.Select(Function(x) x.CustomerAddressUID)
            ' One query loads every edited row, keyed by BetriebUID, and the context tracks those
            ' rows for the later commit.
            Dim entities = context.KundenbetriebeSet.Where(Function(x) addressIds.Contains(x.BetriebUID)).ToDictionary(Function(x) x.BetriebUID, Function(x) x)
            Dim entity As Kundenbetriebe = Nothing

            For Each address In _changedAddresses
                ' An address with no row is skipped, for example one that was added and then
                ' marked as changed in the same session. SaveNewAddresses inserts it instead.
                ' Assignments to a tracked entity are saved when the context commits.
                If entities.TryGetValue(address.CustomerAddressUID, entity) Then
                    entity.Adresstyp = address.Type
                    entity.BetriebUID = address.CustomerAddressUID
                    entity.Bezeichnung = address.Name
                    entity.Email = address.Email
                    entity.Farbe = address.Color
                    entity.FirmaUID = address.CompanyUID
                    entity.GruppeUID = address.GroupUID
                    entity.GültigAb = address.ValidFrom
                    entity.GültigBis = address.ValidTo
                    entity.KategorieUID = address.CategoryUID
                    entity.KundeUID = address.CustomerUID
                    entity.Kürzel = address.Shortname
                    entity.LeiterEmail = address.LeaderEmail
                    entity.LeiterName = address.LeaderName
                    entity.LeiterTelefon = address.LeaderTelefone
                    entity.Notiz = address.Note
                    entity.Ort = address.City
                    entity.PLZ = address.PostCode
                    entity.Servicezeiten = address.ServiceTimes
                    entity.SortId = address.SortId
                    entity.Strasse = address.Street
                    entity.Telefon = address.Telefone
                    entity.Webseite = address.Website
                    entity.Zusatz = address.Addition
                    entity.Öffnungszeiten = address.OpeningTimes
                End If
            Next
        End Sub

        Private Sub SaveDeletedAddresses(context As Entities)
            ' Matching rows are loaded first and then removed. Queued ids with no row are ignored.
            context.KundenbetriebeSet.RemoveRange(context.KundenbetriebeSet.Where(Function(x) _deletedAddresses.Contains(x.BetriebUID)).ToList())
        End Sub

        Private Sub SaveNewAddresses(context As Entities)
            ' Select is lazy, so each entity is built once when AddRange enumerates the set.
            Dim entities = _newAddresses.Select(Function(x) New Kundenbetriebe With
                        {
                        .Adresstyp = x.Type,
                        .BetriebUID = x.CustomerAddressUID,
                        .Bezeichnung = x.Name,
                        .Email = x.Email,
                        .Farbe = x.Color,
                        .FirmaUID = x.CompanyUID,
                        .GruppeUID = x.GroupUID,
                        .GültigAb = x.ValidFrom,
                        .GültigBis = x.ValidTo,
                        .KategorieUID = x.CategoryUID,
                        .KundeUID = x.CustomerUID,
                        .Kürzel = x.Shortname,
                        .LeiterEmail = x.LeaderEmail,
                        .LeiterName = x.LeaderName,
                        .LeiterTelefon = x.LeaderTelefone,
                        .Notiz = x.Note,
                        .Ort = x.City,
                        .PLZ = x.PostCode,
                        .SortId = x.SortId,
                        .Servicezeiten = x.ServiceTimes,
                        .Strasse = x.Street,
                        .Telefon = x.Telefone,
                        .Webseite = x.Website,
                        .Zusatz = x.Addition,
                        .Öffnungszeiten = x.OpeningTimes
                        })

            ' AddRange only stages the inserts; the caller's commit writes them.
            context.KundenbetriebeSet.AddRange(entities)
        End Sub
#End Region
    End Class
End Namespace
