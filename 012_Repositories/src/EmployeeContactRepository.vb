' Buffers contact edits, deletions and additions in memory and writes them to the Kontaktwege
' table through an Entity Framework context only when SaveChanges runs. The read methods merge the
' pending in-memory contacts with stored rows, so callers see unsaved edits and additions but not
' rows queued for deletion. The three sets are shared by the recording methods, the reads and the
' save path. SaveChanges(context) applies them in the order changed, deleted, added, and the
' parameterless SaveChanges commits them and then clears them.
Imports Models.EmployeesAdministration
Imports ExtensionMethods
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Public Class EmployeeContactRepository
    Implements Employee.IContactRepository

    ''' <summary>
    ''' Each save or read gets a new context from this factory and disposes it afterwards, so the
    ''' repository never holds a context between calls.
    ''' </summary>
    Dim _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' On save, a contact here overwrites its stored row. A contact with no stored row is skipped.
    ''' </summary>
    Dim _changed As HashSet(Of Employee.Contact) = New HashSet(Of Employee.Contact)
    ''' <summary>
    ''' Only keys are kept, because the delete step builds key-only stub entities and needs nothing
    ''' else.
    ''' </summary>
    Dim _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
    Dim _added As HashSet(Of Employee.Contact) = New HashSet(Of Employee.Contact)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(contact As Employee.Contact) Implements Employee.IContactRepository.Add
        If contact IsNot Nothing AndAlso Not _added.Contains(contact) Then
            _added.Add(contact)
        End If
    End Sub

    Public Sub Delete(contact As Employee.Contact) Implements Employee.IContactRepository.Delete
        If Not contact Is Nothing Then
            ' A contact that was added but never saved is dropped from the pending additions, so
            ' no delete is issued for a row that was never written. Removing it from _changed as
            ' well keeps the update step off a row that is being deleted.
            If _added.Contains(contact) Then
                _added.Remove(contact)
            Else
                _deleted.Add(contact.ContactUID)
            End If
            _changed.Remove(contact)
        End If
    End Sub

    Public Sub MarkAsChanged(contact As Employee.Contact) Implements Employee.IContactRepository.MarkAsChanged
        If contact IsNot Nothing AndAlso Not _changed.Contains(contact) Then
            _changed.Add(contact)
        End If
    End Sub

    Public Sub ClearChanges() Implements Employee.IContactRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements Employee.IContactRepository.SaveChanges
        ' Opening the connection explicitly keeps one connection open for the whole life of the
        ' context, across the update query and the final commit.
        Using context As Entities = _contextFactory.Invoke()
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' The sets are cleared only after context.SaveChanges returns. If the commit throws,
            ' the pending work stays queued and a later call applies it again.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages the pending work in a caller's context without committing it and without clearing the
    ''' sets, so it can be saved together with other changes.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChangedEmployeeContacts(context)
        If _deleted.Count > 0 Then SaveDeletedEmployeeContacts(context)
        If _added.Count > 0 Then SaveNewEmployeeContacts(context)
    End Sub

    Private Sub SaveChangedEmployeeContacts(context As Entities)
        Dim changedUIDs = (From x In _changed Select x.ContactUID)
        ' One query loads every affected row, keyed by UID. Only the listed fields are copied, so
        ' the link type and the link UID of an existing row stay as they are.
        Dim existingContacts = (From x In context.KontaktwegeSet Where changedUIDs.Contains(x.KontaktwegUID) Select x).ToDictionary(Function(x) x.KontaktwegUID, Function(x) x)

        Dim existing As Kontaktwege = Nothing

        For Each contact In _changed
            If existingContacts.TryGetValue(contact.ContactUID, existing) Then
                With existing
                    .Bezeichnung = contact.Description
                    .Wert = contact.Value
                    .Typ = contact.Type
                    .GültigVon = contact.ValidFrom
                    .GültigBis = contact.ValidUntil
                    .Sichtbarkeitslevel = contact.VisibilityLevel
                    .IstStandard = contact.IsStandard
                End With
            End If
        Next
    End Sub

    Private Sub SaveDeletedEmployeeContacts(context As Entities)
        ' Stub entities that carry only the key are attached and marked Deleted, so the rows are
        ' deleted without being loaded first.
        Dim deletedContacts = (From uid In _deleted Select New Kontaktwege With {.KontaktwegUID = uid}).ToList
        For Each contact In deletedContacts
            context.Entry(contact).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewEmployeeContacts(context As Entities)
        ' The query is deferred and only runs when AddRange enumerates it.
        Dim combinedContacts = From c In _added Select New Kontaktwege With {
             .KontaktwegUID = c.ContactUID,
             .LinkTyp = c.LinkType,
             .LinkUID = c.LinkUID,
             .Bezeichnung = c.Description,
             .Wert = c.Value,
             .Typ = c.Type,
             .GültigVon = c.ValidFrom,
             .GültigBis = c.ValidUntil,
             .Sichtbarkeitslevel = c.VisibilityLevel,
             .IstStandard = c.IsStandard
        }

        context.KontaktwegeSet.AddRange(combinedContacts)
    End Sub

    Public Function GetEmployeeContacts(employeeUID As Guid) As IEnumerable(Of Employee.Contact) Implements Employee.IContactRepository.GetEmployeeContacts
        Using context As Entities = _contextFactory.Invoke().SetAsReadOnly
            ' The query over the sets is deferred and is evaluated against them whenever the
            ' result is enumerated.
            Dim contacts = (From x In _changed.Union(_added) Where x.EmployeeUID = employeeUID)
            ' Example: with a pending edit of contact A for this employee and contact B queued for
            ' deletion, the list is {A, B}, and the database query skips both rows.
            Dim contactUIDs = (From c In contacts Select c.ContactUID).Concat(_deleted).ToList
            ' Rows that also exist as pending edits or additions are excluded here, so the
            ' in-memory version wins in the result. Rows pending deletion are excluded too.
            Dim savedContacts = (From a In context.KontaktwegeSet
                                    Where a.LinkTyp = KontaktLinkTypen.Mitarbeiter AndAlso a.LinkUID = employeeUID AndAlso Not contactUIDs.Contains(a.KontaktwegUID)
                                    Select New Employee.Contact With {
                                    .ContactUID = a.KontaktwegUID,
                                    .LinkType = CType(a.LinkTyp, HumanResourcesEnums.KontaktLinkTypen),
                                    .LinkUID = a.LinkUID,
                                    .Description = a.Bezeichnung,
                                    .Value = a.Wert,
                                    .Type = CType(a.Typ, HumanResourcesEnums.KontaktTypen),
                                    .ValidFrom = a.GültigVon,
                                    .ValidUntil = a.GültigBis,
                                    .VisibilityLevel = CType(a.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel),
                                    .EmployeeUID = a.LinkUID,
                                    .IsStandard = a.IstStandard
                                }).ToList
            ' The result is not materialized. savedContacts is already a list, so enumerating it
            ' never touches the disposed context. The in-memory part reflects the sets at the time
            ' the caller enumerates.
            Return contacts.Union(savedContacts)
        End Using
    End Function

    Public Function GetEmployeeContacts(employeeUIDs As IEnumerable(Of Guid)) As IList(Of Employee.Contact) Implements Employee.IContactRepository.GetEmployeeContacts
        Using context As Entities = _contextFactory.Invoke().SetAsReadOnly
            ' Same merge as the single-employee overload, filtered by a set of employee UIDs.
            Dim contacts = (From x In _changed.Union(_added) Where employeeUIDs.Contains(x.EmployeeUID))
            Dim contactUIDs = (From c In contacts Select c.ContactUID).Concat(_deleted).ToList
            Dim savedContacts = (From a In context.KontaktwegeSet
                                 Where a.LinkTyp = KontaktLinkTypen.Mitarbeiter AndAlso employeeUIDs.Contains(a.LinkUID) AndAlso Not contactUIDs.Contains(a.KontaktwegUID)
                                 Select New Employee.Contact With {
                                     .ContactUID = a.KontaktwegUID,
                                     .LinkType = CType(a.LinkTyp, HumanResourcesEnums.KontaktLinkTypen),
                                     .LinkUID = a.LinkUID,
                                     .Description = a.Bezeichnung,
                                     .Value = a.Wert,
                                     .Type = CType(a.Typ, HumanResourcesEnums.KontaktTypen),
                                     .ValidFrom = a.GültigVon,
                                     .ValidUntil = a.GültigBis,
                                     .VisibilityLevel = CType(a.Sichtbarkeitslevel, HumanResourcesEnums.Sichtbarkeitslevel),
                                     .EmployeeUID = a.LinkUID,
                                     .IsStandard = a.IstStandard
                                }).ToList
            ' Materialized before the context is disposed.
            Return contacts.Union(savedContacts).ToList
        End Using
    End Function

    ''' <summary>
    ''' Example: an employee has phone contacts P1, which is the default, and P2. Passing P2 selects
    ''' both, sets P1.IsStandard to False and P2.IsStandard to True, marks both changed and returns
    ''' True. If the contact is not among the employee's contacts of that type, the old default is
    ''' still cleared and the method returns False.
    ''' </summary>
    Public Function SetAsNewDefaultContact(employeeUID As Guid, contact As Employee.Contact) As Boolean Implements Employee.IContactRepository.SetAsNewDefaultContact
        Dim employeeContacts = GetEmployeeContacts(employeeUID).ToList
        Dim foundDefault As Boolean = False

        For Each ec In employeeContacts.Where(Function(x) x.Type = contact.Type AndAlso (x.IsStandard OrElse x.ContactUID = contact.ContactUID))
            ec.IsStandard = ec.ContactUID = contact.ContactUID
            ' Or rather than OrElse, so every matching contact is still visited and marked
            ' changed.
            foundDefault = foundDefault Or ec.IsStandard
            MarkAsChanged(ec)
        Next

        Return foundDefault
    End Function
End Class
