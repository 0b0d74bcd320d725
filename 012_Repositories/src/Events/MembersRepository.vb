' Reads event members from the database through an entity context and holds pending additions,
' edits and deletions in memory until SaveChanges stages them on a context the caller supplies.
' Each read merges the two sources: rows changed or deleted locally are left out of the query, and
' the locally changed and new members of the event are appended after them. Rows are projected
' into EventMember objects, then SetAdditionalData runs batched lookups that fill names,
' employment details and state display data. SaveChanges only stages updates, deletes and inserts;
' the shown code neither saves the context nor clears the buffers, which ClearChanges does.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Events
Imports StringMethods.Strings

Namespace Events
    Partial Public Class MembersRepository
        Implements IMembersRepository
        ''' <summary>
        ''' Only the read path without a caller context uses this factory, and each such read
        ''' creates and disposes its own context.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Members edited since loading. MarkAsChanged never adds a member already pending as new,
        ''' and Delete removes entries from this set.
        ''' </summary>
        Private ReadOnly _changedMembers As New HashSet(Of EventMember)
        ''' <summary>
        ''' Holds only the ids of saved members queued for deletion. Members deleted while still
        ''' pending as new never reach this set.
        ''' </summary>
        Private ReadOnly _deletedMembers As New HashSet(Of Guid)
        ''' <summary>
        ''' Members not yet in the database, which are inserted on save.
        ''' </summary>
        Private ReadOnly _newMembers As New HashSet(Of EventMember)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting null here lets GetDbMembers invoke the factory without checking it.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(member As EventMember) Implements IMembersRepository.Add
            ' Null is ignored, and adding the same member twice has no effect.
            If member IsNot Nothing AndAlso Not _newMembers.Contains(member) Then
                _newMembers.Add(member)
            End If
        End Sub

        Public Sub Delete(member As EventMember) Implements IMembersRepository.Delete
            ' A second delete of a member whose id is already queued is ignored.
            If member IsNot Nothing AndAlso Not _deletedMembers.Contains(member.EventMemberUID) Then
                ' An unsaved new member is just dropped from the pending inserts, so no database
                ' delete is queued for it.
                If _newMembers.Contains(member) Then
                    _newMembers.Remove(member)
                Else
                    _deletedMembers.Add(member.EventMemberUID)
                End If
                ' Pending edits are discarded in both branches, so SaveChangedMembers will not
                ' write to a row that is being removed or was never inserted.
                _changedMembers.Remove(member)
            End If
        End Sub

        Public Sub MarkAsChanged(member As EventMember) Implements IMembersRepository.MarkAsChanged
            ' New members are not tracked as changed because their insert at save already carries
            ' their current values.
            If member IsNot Nothing AndAlso
               Not _changedMembers.Contains(member) AndAlso
               Not _newMembers.Contains(member) Then
                _changedMembers.Add(member)
            End If
        End Sub

        ''' <summary>
        ''' Example for event E with database rows A, B and C, where A is changed locally, B is
        ''' deleted and D is new: the query returns only C, then A and D are appended, giving C, A,
        ''' D. The ignored ids do not depend on the event, so a member moved in memory from E to F
        ''' drops out of E's list and appears only under F.
        ''' </summary>
        Public Function GetEventMembers(eventId As Guid) As IEnumerable(Of EventMember) Implements IMembersRepository.GetEventMembers
            Dim ignoredIds = _changedMembers.Select(Function(x) x.EventMemberUID).Union(_deletedMembers)

            Dim members = GetDbMembers(Function(x) x.EventUID = eventId AndAlso Not ignoredIds.Contains(x.EventTeilnehmerUID))
            members.AddRange(
                _changedMembers.Union(_newMembers).
                        Where(Function(x) x.EventUID = eventId))

            Return members
        End Function

        ''' <summary>
        ''' Works like the other overload but queries through the caller's context, which must be
        ''' usable and is not disposed here.
        ''' </summary>
        Public Function GetEventMembers(context As Entities, eventId As Guid) As IEnumerable(Of EventMember)
            Dim ignoredIds = _changedMembers.Select(Function(x) x.EventMemberUID).Union(_deletedMembers)

            Dim members = GetDbMembers(context, Function(x) x.EventUID = eventId AndAlso Not ignoredIds.Contains(x.EventTeilnehmerUID))
            members.AddRange(
                _changedMembers.Union(_newMembers).
                        Where(Function(x) x.EventUID = eventId))

            Return members
        End Function

        ''' <summary>
        ''' Wraps the context-based overload in a short-lived context that is disposed when the call
        ''' returns.
        ''' </summary>
        Private Function GetDbMembers(query As Expressions.Expression(Of Func(Of EventTeilnehmer, Boolean))) As List(Of EventMember)
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opening the connection explicitly keeps one connection open across the main
                ' query and the follow-up lookups in SetAdditionalData.
                context.Database.Connection.Open()
                Return GetDbMembers(context, query)
            End Using

        End Function

        ''' <summary>
        ''' The projection runs in the query, and ToList materializes it before enrichment.
        ''' StateColor starts at -1, and members that FillStates does not reach keep that value.
        ''' </summary>
        Private Function GetDbMembers(context As Entities, query As Expressions.Expression(Of Func(Of EventTeilnehmer, Boolean))) As List(Of EventMember)
            Dim dbMembers = context.EventTeilnehmerSet.Where(query)
            Dim members = dbMembers.Select(Function(member) New EventMember With {
                .EventMemberUID = member.EventTeilnehmerUID,
                .EventUID = member.EventUID,
                .MemberFunction = member.Funktion,
                .StateUID = member.StatusUID,
                .Type = CType(member.TeilnehmerTyp, EventTeilnehmerTyp),
                .VIPLevel = member.VIPLevel,
                .LinkUID = member.TeilnehmerUID,
                .ChangedAt = member.GeändertAm,
                .CreatorUID = member.ErstellerUID,
                .CreatedAt = member.ErstelltAm,
                .EnterCode = member.ZutrittsCode,
                .EnterDate = member.ZutrittUm,
                .EnterPräfix = member.ZutrittPräfix,
                .ExitDate = member.AustrittUm,
                .InvitedFrom = member.EingeladenVon,
                .PlaceInfo = member.Platzinfos,
                .StateColor = -1,
                .TicketID = member.TicketId}).ToList()
            ' Only the database rows are enriched. The in-memory members that GetEventMembers
            ' appends afterwards keep whatever values they already carry.
            SetAdditionalData(context, members)
            Return members
        End Function

        ''' <summary>
        ''' An empty list returns before any lookup query runs. Each Fill method reads the id sets
        ''' and member groups that FillInfo builds from the list.
        ''' </summary>
        Private Sub SetAdditionalData(context As Entities, members As List(Of EventMember))
            If members.Count = 0 Then
                Return
            End If
            Dim memberInfo As New MemberInfo
            memberInfo.FillInfo(members)

            FillEmploymentEventMember(context, memberInfo)
            FillOtherEventMember(context, memberInfo)
            FillCustomerEventMember(context, memberInfo)
            FillFamilyEventMember(context, memberInfo)
            FillStates(context, memberInfo)
        End Sub

        ''' <summary>
        ''' Inner joins drop any employment that lacks a matching employee, business or department
        ''' row. Results are keyed by employment UID and matched against each member's LinkUID.
        ''' </summary>
        Private Sub FillEmploymentEventMember(context As Entities, info As MemberInfo)
            If Not info.EmploymentIds.Any() Then
                Return
            End If
            Dim membersDictionary = (From employment In context.ADR_BeschäftigungenSet
                                     Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                                     Join business In context.FST_BetriebeSet On employment.StammbetriebUID Equals business.BetriebUID
                                     Join department In context.FST_AbteilungenSet On employment.StammabteilungUID Equals department.AbteilungUID
                                     Where info.EmploymentIds.Contains(employment.BeschäftigungUID)
                                     Select employment.BeschäftigungUID, employment.Mitarbeiterkategorie, employee.Vorname, employee.Name, employee.Geschlecht,
                                            BusinessName = business.Bezeichnung, DepartmentName = department.Bezeichnung).
                         ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)
            For Each member In info.MembersWithEmployments
                ' Employments without a matching row keep their names unset.
                If membersDictionary.ContainsKey(member.LinkUID) Then
                    Dim data = membersDictionary(member.LinkUID)
                    member.FirstName = data.Vorname
                    member.LastName = data.Name
                    ' The stored flag maps True to Weiblich and False to Männlich.
                    member.Gender = If(data.Geschlecht, HumanResourcesEnums.Geschlecht.Weiblich, HumanResourcesEnums.Geschlecht.Männlich)
                    member.EmploymentCategory = CType(data.Mitarbeiterkategorie, HumanResourcesEnums.MitarbeiterKategorie)
                    member.BusinessName = data.BusinessName
                    member.DepartmentName = data.DepartmentName
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each LinkUID in this group must have a matching row, because the dictionary is indexed
        ''' directly and a missing key throws KeyNotFoundException.
        ''' </summary>
        Private Sub FillOtherEventMember(context As Entities, info As MemberInfo)
            If Not info.OtherIds.Any() Then
                Return
            End If
            Dim membersDictionary = (From member In context.FremdteilnehmerSet
                                     Where info.OtherIds.Contains(member.FremdteilnehmerUID)
                                     Select member.FremdteilnehmerUID, member.Vorname, member.Nachname, member.Geschlecht).
                         ToDictionary(Function(x) x.FremdteilnehmerUID, Function(x) x)
            For Each member In info.MembersWithOthers
                Dim data = membersDictionary(member.LinkUID)
                member.FirstName = data.Vorname
                ' Unlike the employment lookup, gender is cast straight from the stored value.
                member.Gender = CType(data.Geschlecht, HumanResourcesEnums.Geschlecht)
                member.LastName = data.Nachname
            Next
        End Sub

        Private Sub FillCustomerEventMember(context As Entities, info As MemberInfo)
            If Not info.CustomerContactIds.Any() Then
                Return
            End If
            ' Each value is a two-element array of first name and last name, read by position
            ' below.
            Dim membersDictionary =
                (From ap In context.AnsprechpartnerSet
                    Where info.CustomerContactIds.Contains(ap.AnsprechpartnerUID)
                    Select ap.AnsprechpartnerUID, ap.Vorname, ap.Nachname).
                ToDictionary(Function(x) x.AnsprechpartnerUID, Function(x) {x.Vorname, x.Nachname})
            Dim data As String() = Nothing
            For Each member In info.MembersWithCustomerContacts
                ' Contacts without a matching row are skipped and keep their names unset.
                If membersDictionary.TryGetValue(member.LinkUID, data) Then
                    member.FirstName = data(0)
                    member.LastName = data(1)
                End If
            Next
        End Sub

        Private Sub FillFamilyEventMember(context As Entities, info As MemberInfo)
            If Not info.FamilyMemberIds.Any() Then
                Return
            End If
            ' Uses the same two-element array layout and skip-on-missing rule as the customer
            ' contact lookup.
            Dim membersDictionary =
                (From f In context.ADR_FamilienmitgliederSet
                    Where info.FamilyMemberIds.Contains(f.FamilienmitgliedUID)
                    Select f.FamilienmitgliedUID, f.Vorname, f.Name).
                ToDictionary(Function(x) x.FamilienmitgliedUID, Function(x) {x.Vorname, x.Name})
            Dim data As String() = Nothing
            For Each member In info.MembersWithFamilyMembers
                If membersDictionary.TryGetValue(member.LinkUID, data) Then
                    member.FirstName = data(0)
                    member.LastName = data(1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' No early return here, so the status query runs even when no state ids were collected.
        ''' </summary>
        Private Sub FillStates(context As Entities, info As MemberInfo)
            Dim statusDictionary = (From x In context.StatuswerteSet
                Where info.StateIds.Contains(x.StatusUID)
                Select Icon = x.Symbole.SymbolKlein, x.StatusUID, x.Bezeichnung, x.SortId, x.Farbe).
                            ToDictionary(Function(x) x.StatusUID, Function(x) x)
            For Each member In info.MembersWithStates
                ' Each member in this group needs a non-null StateUID with a matching status row.
                ' Otherwise Value or the dictionary indexer throws.
                Dim state = statusDictionary(member.StateUID.Value)
                member.StateColor = state.Farbe
                ' The image comes from the related symbol's small variant.
                member.StateImage = state.Icon
                member.StateName = state.Bezeichnung
                member.StateSortId = state.SortId
            Next
        End Sub

        ''' <summary>
        ''' Discards every pending edit, deletion and addition. Use it after the context has been
        ''' persisted, or to abandon the changes.
        ''' </summary>
        Public Sub ClearChanges() Implements IMembersRepository.ClearChanges
            _changedMembers.Clear()
            _deletedMembers.Clear()
            _newMembers.Clear()
        End Sub

        ''' <summary>
        ''' Stages updates first, then deletes, then inserts, and skips each step when its buffer is
        ''' empty. Persisting the context and clearing the buffers are left to the caller.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedMembers.Count > 0 Then
                SaveChangedMembers(context)
            End If
            If _deletedMembers.Count > 0 Then
                SaveDeletedMembers(context)
            End If
            If _newMembers.Count > 0 Then
                SaveNewMembers(context)
            End If
        End Sub

        Private Sub SaveChangedMembers(context As Entities)
            ' This query is deferred and evaluates over _changedMembers when the database query
            ' below runs.
            Dim ids = _changedMembers.Select(Function(x) x.EventMemberUID)

            Dim dbMembers = (From x In context.EventTeilnehmerSet
                Where ids.Contains(x.EventTeilnehmerUID)).
                ToDictionary(Function(x) x.EventTeilnehmerUID, Function(x) x)

            Dim dbMember As EventTeilnehmer = Nothing
            ' Loaded entities are overwritten field by field, so the context tracks them as
            ' modified. Changed members whose row no longer exists are skipped.
            For Each member In _changedMembers
                If dbMembers.TryGetValue(member.EventMemberUID, dbMember) Then
                    dbMember.AustrittUm = member.ExitDate
                    dbMember.EingeladenVon = member.InvitedFrom
                    dbMember.ErstellerUID = member.CreatorUID
                    dbMember.ErstelltAm = member.CreatedAt
                    dbMember.EventUID = member.EventUID
                    dbMember.Funktion = member.MemberFunction
                    dbMember.GeändertAm = member.ChangedAt
                    dbMember.GeändertVonUID = member.ChangedBy
                    dbMember.Platzinfos = member.PlaceInfo
                    dbMember.StatusUID = member.StateUID
                    dbMember.TeilnehmerTyp = member.Type
                    dbMember.TeilnehmerUID = member.LinkUID
                    dbMember.TicketId = member.TicketID
                    dbMember.VIPLevel = member.VIPLevel
                    dbMember.ZutrittPräfix = member.EnterPräfix
                    dbMember.ZutrittsCode = member.EnterCode
                    dbMember.ZutrittUm = member.EnterDate
                End If
            Next
        End Sub

        Private Sub SaveDeletedMembers(context As Entities)
            ' The rows are loaded first because RemoveRange works on entities the context tracks.
            ' Queued ids with no row are ignored.
            Dim members = (From x In context.EventTeilnehmerSet
                Where _deletedMembers.Contains(x.EventTeilnehmerUID)).ToList()
            context.EventTeilnehmerSet.RemoveRange(members)
        End Sub

        Private Sub SaveNewMembers(context As Entities)
            ' The key is copied from EventMemberUID rather than generated here. The Select is
            ' lazy, and AddRange enumerates it once to create the entities.
            Dim members = _newMembers.Select(Function(member) New EventTeilnehmer With {
                .AustrittUm = member.ExitDate,
                .EingeladenVon = member.InvitedFrom,
                .ErstellerUID = member.CreatorUID,
                .ErstelltAm = member.CreatedAt,
                .EventTeilnehmerUID = member.EventMemberUID,
                .EventUID = member.EventUID,
                .Funktion = member.MemberFunction,
                .GeändertAm = member.ChangedAt,
                .GeändertVonUID = member.ChangedBy,
                .Platzinfos = member.PlaceInfo,
                .StatusUID = member.StateUID,
                .TeilnehmerTyp = member.Type,
                .TeilnehmerUID = member.LinkUID,
                .TicketId = member.TicketID,
                .VIPLevel = member.VIPLevel,
                .ZutrittPräfix = member.EnterPräfix,
                .ZutrittsCode = member.EnterCode,
                .ZutrittUm = member.EnterDate})
            context.EventTeilnehmerSet.AddRange(members)
        End Sub
    End Class
End Namespace
