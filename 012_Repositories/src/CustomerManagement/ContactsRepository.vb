' Keeps contact edits in memory as a unit of work and writes them to the database only on save.
' Add, Delete and MarkAsChanged fill three pending sets. The read methods return pending new and
' changed contacts together with stored rows from the single-argument GetContacts query, leaving
' out ids queued for deletion and stored copies of changed contacts. SaveChanges applies changes,
' then deletions, then inserts through one context, commits them, and only then empties the
' pending sets.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports ExtensionMethods
Imports Models.CustomerManagement

Namespace CustomerManagement
    Partial Public Class ContactsRepository
        Implements IContactsRepository

        ''' <summary>
        ''' Invoked once per read or save that needs a context; each context it returns is disposed
        ''' when its Using block ends.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Pending changed and new contacts are held as objects and matched by Contact's equality,
        ''' while deletions keep only the id.
        ''' </summary>
        Private ReadOnly _changedContacts As New HashSet(Of Contact)
        Private ReadOnly _deletedContacts As New HashSet(Of Guid)
        Private ReadOnly _newContacts As New HashSet(Of Contact)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejected here so that later reads and saves never meet a missing factory.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(contact As Contact) Implements IContactsRepository.Add
            ' Adding the same contact twice leaves a single entry, and Nothing is ignored.
            If contact IsNot Nothing AndAlso Not _newContacts.Contains(contact) Then _newContacts.Add(contact)
        End Sub

        Public Sub Delete(contact As Contact) Implements IContactsRepository.Delete
            If contact IsNot Nothing Then
                ' A new contact that was never stored is dropped from the new set, so saving
                ' neither inserts it nor deletes it.
                If _newContacts.Contains(contact) Then
                    _newContacts.Remove(contact)
                Else
                    _deletedContacts.Add(contact.ContactUID)
                End If
                ' Removing it here keeps SaveChangedContacts from updating a row that is about to
                ' be removed.
                _changedContacts.Remove(contact)
            End If
        End Sub

        Public Sub MarkAsChanged(contact As Contact) Implements IContactsRepository.MarkAsChanged
            If contact IsNot Nothing AndAlso Not _changedContacts.Contains(contact) Then _changedContacts.Add(contact)
        End Sub

        Public Function GetContact(id As Guid) As Contact Implements IContactsRepository.GetContact
            ' The lookup checks new contacts first, then changed contacts, then the database; a
            ' stored id queued for deletion returns Nothing without opening a context.
            Dim result = _newContacts.FirstOrDefault(Function(x) x.ContactUID = id)

            If result Is Nothing Then result = _changedContacts.FirstOrDefault(Function(x) x.ContactUID = id)
            If result Is Nothing AndAlso Not _deletedContacts.Contains(id) Then
                Using context = _contextFactory.Invoke()
                    result = GetContacts(context).FirstOrDefault(Function(x) x.ContactUID = id)
                End Using
            End If

            Return result
        End Function

        Public Function GetContacts(ids As IEnumerable(Of Guid)) As IEnumerable(Of Contact)
            Dim result = _newContacts.Where(Function(x) ids.Contains(x.ContactUID))

            ' Union keeps one copy of a contact that sits in both the new and the changed sets.
            result = result.Union(_changedContacts.Where(Function(x) ids.Contains(x.ContactUID)))
            ' The stored contacts are added to the pending new and changed matches; a new contact
            ' has no row yet, a changed one stands in for its row, and a deleted one is left out.
            Dim deletedOrChangedIds = _changedContacts.Select(Function(x) x.ContactUID).Union(_deletedContacts)
            Using context = _contextFactory.Invoke()
                ' ToList runs the query while the context is still open. For ids {A,B,C}, with A
                ' new, B changed and C stored, the result is A, B and C's row; if C is queued for
                ' deletion, only A and B come back.
                result = result.Concat(GetContacts(context).Where(Function(x) ids.Contains(x.ContactUID) AndAlso Not deletedOrChangedIds.Contains(x.ContactUID))).ToList
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Works like the overload above but uses a context the caller supplies, opens and
        ''' disposes.
        ''' </summary>
        Public Function GetContacts(context As Entities, ids As IEnumerable(Of Guid)) As IEnumerable(Of Contact)
            Dim result = _newContacts.Where(Function(x) ids.Contains(x.ContactUID))

            result = result.Union(_changedContacts.Where(Function(x) ids.Contains(x.ContactUID)))
            Dim deletedOrChangedIds = _changedContacts.Select(Function(x) x.ContactUID).Union(_deletedContacts)
            result = result.Concat(GetContacts(context).Where(Function(x) ids.Contains(x.ContactUID) AndAlso Not deletedOrChangedIds.Contains(x.ContactUID))).ToList

            Return result
        End Function

        Public Function GetCustomerContacts(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of Contact) Implements IContactsRepository.GetCustomerContacts
            If customerIds Is Nothing Then
                ' A missing customer list yields an empty array instead of querying.
                Return {}
            Else
                Using context = _contextFactory.Invoke()
                    Dim deletedOrChangedIds = _changedContacts.Select(Function(x) x.ContactUID).Union(_deletedContacts)
                    ' Stored rows are filtered by customer and materialized into a List so that
                    ' the pending contacts can be appended to it.
                    Dim result = GetContacts(context).Where(Function(x) customerIds.Contains(x.CustomerUID) AndAlso Not deletedOrChangedIds.Contains(x.ContactUID)).ToList
                    ' Pending contacts come after the stored rows and are filtered by the same
                    ' customer ids, skipping any whose id is queued for deletion.
                    Dim changedAndNewContacts = _changedContacts.Union(_newContacts).Where(Function(x) Not _deletedContacts.Contains(x.ContactUID) AndAlso customerIds.Contains(x.CustomerUID))

                    result.AddRange(changedAndNewContacts)

                    Return result
                End Using
            End If
        End Function

        Public Sub ClearChanges() Implements IContactsRepository.ClearChanges
            _changedContacts.Clear()
            _deletedContacts.Clear()
            _newContacts.Clear()
        End Sub

        Public Sub SaveChanges() Implements IContactsRepository.SaveChanges
            Using context = _contextFactory.Invoke
                ' The connection is opened here and held open across the lookups in
                ' SaveChanges(context) and the final commit.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Reached only if the commit succeeds, so a failed save leaves the pending sets as
                ' they were.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Applies the pending sets to the given context without committing; the caller must call
        ''' context.SaveChanges and then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedContacts.Count > 0 Then SaveChangedContacts(context)
            If _deletedContacts.Count > 0 Then SaveDeletedContacts(context)
            If _newContacts.Count > 0 Then SaveNewContacts(context)
        End Sub

        Private Sub SaveChangedContacts(context As Entities)
            Dim changedIDs = _changedContacts.Select(Function(x) x.ContactUID)
            ' One query loads every stored row for the changed ids, keyed by id for the loop
            ' below.
            Dim changed = context.AnsprechpartnerSet.Where(Function(x) changedIDs.Contains(x.AnsprechpartnerUID)).ToDictionary(Function(x) x.AnsprechpartnerUID, Function(x) x)

            Dim entity As Ansprechpartner = Nothing
            For Each contact In _changedContacts
                ' A changed contact with no stored row is skipped, so nothing is inserted for it.
                If changed.TryGetValue(contact.ContactUID, entity) Then
                    entity.AnsprechpartnerUID = contact.ContactUID
                    entity.BetriebUID = contact.AddressUID
                    entity.Funktion = contact.Function
                    entity.Geburtstag = contact.Birthday
                    entity.GültigAb = contact.ValidFrom
                    entity.GültigBis = contact.ValidTo
                    entity.KundeUID = contact.CustomerUID
                    entity.Nachname = contact.Lastname
                    entity.Notiz = contact.Note
                    entity.Ort = contact.City
                    entity.PLZ = contact.Postcode
                    entity.Rufname = contact.Nickname
                    entity.SortId = contact.SortId
                    entity.StatusUID = contact.StateUID
                    entity.Straße = contact.Street
                    entity.Vorname = contact.Firstname
                End If
            Next
        End Sub

        Private Sub SaveDeletedContacts(context As Entities)
            ' The matching rows are loaded first and then marked for removal; they are deleted
            ' when the context saves.
            context.AnsprechpartnerSet.RemoveRange(context.AnsprechpartnerSet.Where(Function(x) _deletedContacts.Contains(x.AnsprechpartnerUID)).ToList)
        End Sub

        Private Sub SaveNewContacts(context As Entities)
            ' Each new contact is mapped field for field to a new entity, the same mapping used
            ' for updates; AddRange enumerates the projection.
            Dim addable = _newContacts.Select(Function(x) New Ansprechpartner With
             {
                    .AnsprechpartnerUID = x.ContactUID,
                    .BetriebUID = x.AddressUID,
                    .Funktion = x.Function,
                    .Geburtstag = x.Birthday,
                    .GültigAb = x.ValidFrom,
                    .GültigBis = x.ValidTo,
                    .KundeUID = x.CustomerUID,
                    .Nachname = x.Lastname,
                    .Notiz = x.Note,
                    .Ort = x.City,
                    .PLZ = x.Postcode,
                    .Rufname = x.Nickname,
                    .SortId = x.SortId,
                    .StatusUID = x.StateUID,
                    .Straße = x.Street,
                    .Vorname = x.Firstname
                }
             )
            context.AnsprechpartnerSet.AddRange(addable)
        End Sub
    End Class
End Namespace
