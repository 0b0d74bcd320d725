' Holds unsaved changes to meeting participants in memory and writes them through an Entity
' Framework context created by the injected factory. Participants come from three tables
' (employments, customer contact persons and foreign participants) and are projected into one
' Participant model, while new foreign participants arrive as their own ForeignParticipant type.
' Add, Delete and MarkAsChanged only record into four pending sets, and the read methods combine
' stored rows with those sets so callers already see unsaved edits. SaveChanges applies updates,
' then deletions, then inserts, and either commits and clears itself or leaves the commit to the
' caller's shared context.
Imports System.Data.Entity
Imports Lorvator
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.MeetingManagement
Imports ParticipantType = Models.MeetingManagement.ParticipantType

Namespace MeetingManagement

    <RepositoryComponent()>
    Partial Public Class ParticipantsRepository
        Implements IParticipantsRepository, IDataComponent
        ''' <summary>
        ''' Invoked once per read or save, and each created context is disposed by its Using block,
        ''' so no context outlives a call.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Participants whose edited values should replace the stored row; their ids hide the
        ''' stored versions in reads and select the rows SaveChangedParticipants updates.
        ''' </summary>
        Private ReadOnly _changedParticipants As New HashSet(Of Participant)
        ''' <summary>
        ''' Holds ids only, since a deleted participant may be of any of the three kinds;
        ''' SaveDeletedParticipants looks each id up in all three tables.
        ''' </summary>
        Private ReadOnly _deletedParticipants As New HashSet(Of Guid)
        ''' <summary>
        ''' Employee and customer participants not yet stored; SaveNewParticipants gives each a
        ''' usable id before inserting it.
        ''' </summary>
        Private ReadOnly _newParticipants As New HashSet(Of Participant)
        ''' <summary>
        ''' Foreign participants not yet stored, kept in their own type because they carry the name,
        ''' phone and note fields that map to the foreign table.
        ''' </summary>
        Private ReadOnly _newForeignParticipants As New HashSet(Of ForeignParticipant)

        ''' <summary>
        ''' Rejects a missing factory at construction, so later calls cannot fail on it.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Nothing and an entry already pending are ignored, so adding the same object twice queues
        ''' one insert.
        ''' </summary>
        Public Sub Add(participant As Participant) Implements IParticipantsRepository.Add
            If participant IsNot Nothing AndAlso Not _newParticipants.Contains(participant) Then
                _newParticipants.Add(participant)
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the other Add: Nothing and entries already pending are ignored.
        ''' </summary>
        Public Sub Add(foreign As ForeignParticipant) Implements IParticipantsRepository.Add
            If foreign IsNot Nothing AndAlso Not _newForeignParticipants.Contains(foreign) Then
                _newForeignParticipants.Add(foreign)
            End If
        End Sub

        ''' <summary>
        ''' Undoes a pending insert if there is one, otherwise queues deletion of the stored row; in
        ''' both cases any pending update is dropped, so the participant is neither written nor read
        ''' back.
        ''' </summary>
        Public Sub Delete(participant As Participant) Implements IParticipantsRepository.Delete
            If participant IsNot Nothing Then
                ' A pending foreign participant is matched by id, because it is a different type
                ' than the Participant passed in.
                Dim newForeign = _newForeignParticipants.FirstOrDefault(Function(x) x.ParticipantUID = participant.ParticipantUID)
                If newForeign IsNot Nothing Then
                    _newForeignParticipants.Remove(newForeign)
                ElseIf _newParticipants.Contains(participant) Then
                    _newParticipants.Remove(participant)
                Else
                    ' Reached for a participant pending in neither insert set, so it is taken to
                    ' be stored; a second call adds nothing, as the set keeps one copy of each id.
                    _deletedParticipants.Add(participant.ParticipantUID)
                End If

                ' Without this, SaveChangedParticipants would update a row that
                ' SaveDeletedParticipants then removes, and reads would still return the edited
                ' copy.
                _changedParticipants.Remove(participant)
            End If
        End Sub

        ''' <summary>
        ''' Ignores Nothing and repeats; the object itself is kept, so edits made to it any time
        ''' before SaveChanges are the values written.
        ''' </summary>
        Public Sub MarkAsChanged(participant As Participant) Implements IParticipantsRepository.MarkAsChanged
            If participant IsNot Nothing AndAlso Not _changedParticipants.Contains(participant) Then
                _changedParticipants.Add(participant)
            End If
        End Sub

        Public Function GetParticipant(id As Guid) As Participant Implements IParticipantsRepository.GetParticipant
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Returns one meeting's participants: stored employee, foreign and customer participants
        ''' minus those pending as changed or deleted, plus the pending new, changed and new foreign
        ''' ones for that meeting.
        ''' </summary>
        Public Function GetParticipants(meetingId As Guid) As IEnumerable(Of Participant) Implements IParticipantsRepository.GetParticipants
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Opening the connection explicitly makes Entity Framework keep it open for the
                ' several queries below instead of opening and closing it per query.
                context.Database.Connection.Open()
                ' Stored rows with these ids are skipped, so an edited participant appears once,
                ' with its in-memory values, and a deleted one not at all.
                Dim updatedParticipants = _changedParticipants.Select(Function(x) x.ParticipantUID).Union(_deletedParticipants)


                'Get Participants from Database and filter out deleted and updated entities.

                Dim empParticipants = GetEmploymentParticipants(context) _
                      .Where(Function(x) x.MeetingUID = meetingId AndAlso Not updatedParticipants.Contains(x.ParticipantUID)).ToList()

                ' Foreign rows are read untracked and projected by the same helper that turns
                ' pending foreign participants into Participant objects below.
                Dim foreignParticipants = GetForeignParticipants(context.TerminFremdteilnehmerSet.AsNoTracking()) _
                    .Where(Function(x) x.MeetingUID = meetingId AndAlso Not updatedParticipants.Contains(x.ParticipantUID)).ToList()

                ' The filter and ToList run first, so e-mail addresses are fetched only for this
                ' meeting's customer participants, in one extra query.
                Dim contactPersonParticipants = WithEmailAddresses(context, GetContactPersonParticipants(context) _
                    .Where(Function(x) x.MeetingUID = meetingId AndAlso Not updatedParticipants.Contains(x.ParticipantUID)).ToList())

                'Add new Entities in current context
                Dim newParticipants = _newParticipants.Union(_changedParticipants) _
                    .Union(GetForeignParticipants(_newForeignParticipants.Select(AddressOf CreateNewForeignParticipant).AsQueryable())) _
                    .Where(Function(x) x.MeetingUID = meetingId AndAlso Not _deletedParticipants.Contains(x.ParticipantUID))

                ' The database lists are already loaded, but the pending part is a deferred query
                ' over the in-memory sets, so it is read when the caller enumerates the result,
                ' after the context is closed; Union also drops items that compare equal.
                Return empParticipants _
                                .Union(foreignParticipants) _
                                .Union(newParticipants) _
                                .Union(contactPersonParticipants) _
                                .Select(Function(x) x)
            End Using
        End Function

        ''' <summary>
        ''' Returns the participations of one employment, contact person or foreign participant
        ''' across all meetings, chosen by type; any other type yields only the pending entries.
        ''' </summary>
        Public Function GetParticipations(participantId As Guid, type As TerminTeilnehmerarten) As IEnumerable(Of Participant) Implements IParticipantsRepository.GetParticipations
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Same exclusion as in GetParticipants: stored rows that are changed or deleted in
                ' memory are skipped.
                Dim updatedParticipants = _changedParticipants.Select(Function(x) x.ParticipantUID).Union(_deletedParticipants)


                'Get Participants from Database and filter out deleted and updated entities.

                Dim dtoParticipants As List(Of Participant)
                ' Each case reads only the table for that kind and matches TypeItemUID, which is
                ' the employment id, the contact person id, or for foreign participants the
                ' foreign row's own id.
                Select Case type
                    Case TerminTeilnehmerarten.Kunde
                        dtoParticipants = WithEmailAddresses(context, GetContactPersonParticipants(context) _
                            .Where(Function(x) Not updatedParticipants.Contains(x.ParticipantUID) AndAlso x.TypeItemUID = participantId).ToList())
                    Case TerminTeilnehmerarten.Mitarbeiter
                        dtoParticipants = GetEmploymentParticipants(context) _
                            .Where(Function(x) Not updatedParticipants.Contains(x.ParticipantUID) AndAlso x.TypeItemUID = participantId).ToList()
                    Case TerminTeilnehmerarten.Fremdtermin
                        dtoParticipants = GetForeignParticipants(context.TerminFremdteilnehmerSet.AsNoTracking()) _
                            .Where(Function(x) Not updatedParticipants.Contains(x.ParticipantUID) AndAlso x.TypeItemUID = participantId).ToList()
                    Case Else
                        dtoParticipants = New List(Of Participant)

                End Select

                'Add new Entities in current context
                Dim newParticipants = _newParticipants.Union(_changedParticipants).Where(Function(x) x.Type = type AndAlso x.TypeItemUID = participantId)
                ' Appends pending new and changed participants of the matching type and item;
                ' pending entries from Add(ForeignParticipant) are not merged here. Unlike
                ' GetParticipants, the whole list is built before the context closes.
                dtoParticipants.AddRange(newParticipants)

                Return dtoParticipants
            End Using
        End Function

        ''' <summary>
        ''' The employments taking part, with the name of the employee and the colors of the
        ''' employment's department and business (-1 where it has none).
        ''' </summary>
        Private Function GetEmploymentParticipants(context As Entities) As IQueryable(Of Participant)
            ' Returns an unexecuted query, so a caller's Where and ToList become a single database
            ' query; EmailAddress and NumberOfTasks are left unset here.
            Return context.TerminTeilnehmerSet.Select(Function(p) New Participant With {
                .ParticipantUID = p.TerminTeilnehmerUID,
                .MeetingUID = p.TerminUID,
                .TypeItemUID = p.BeschäftigungUID,
                .TypeItemName = p.ADR_Beschäftigungen.ADR.Rufname,
                .TypeItemShortName = p.ADR_Beschäftigungen.ADR.Kürzel,
                .Gender = p.ADR_Beschäftigungen.ADR.Geschlecht,
                .DepartmentName = p.ADR_Beschäftigungen.FST_AbteilungenStamm.Bezeichnung,
                .DepartmentColor = If(p.ADR_Beschäftigungen.FST_AbteilungenStamm Is Nothing, -1, p.ADR_Beschäftigungen.FST_AbteilungenStamm.Farbe),
                .FactoryName = p.ADR_Beschäftigungen.FST_BetriebeStamm.Bezeichnung,
                .FactoryColor = If(p.ADR_Beschäftigungen.FST_BetriebeStamm Is Nothing, -1, p.ADR_Beschäftigungen.FST_BetriebeStamm.Farbe),
                .[Function] = p.Funktion,
                .SortId = p.SortId,
                .ParticipationType = CType(p.Typ, TeilnehmerTypen),
                .State = CType(p.TeilnahmeStatus, TerminTeilnahmeStatus),
                .Type = ParticipantType.Employee})
        End Function

        ''' <summary>
        ''' Takes a query rather than a context so one projection serves both the database set and
        ''' pending rows wrapped with AsQueryable, where it runs in memory. For Nachname "Doe" and
        ''' Vorname "Jane" the name becomes "Doe, Jane".
        ''' </summary>
        Private Function GetForeignParticipants(rows As IQueryable(Of TerminFremdteilnehmer)) As IEnumerable(Of Participant)
            ' Foreign rows carry no department or factory, so fixed values are used: "Extern",
            ' colors -1, SortId 99, no tasks. ParticipantUID and TypeItemUID are both
            ' FremdteilnehmerUID, so a foreign participant's item id is its own row id. The rows
            ' are stored ones or, for a foreign participant not yet saved, the row it will be.
            Return _
                rows.Select _
                    (Function(p) New Participant With _
                          {
                              .DepartmentColor = -1,
                              .DepartmentName = "Extern",
                              .EmailAddress = p.Email,
                              .TypeItemFoto = Nothing,
                              .SortId = 99,
                              .TypeItemName = p.Nachname + ", " + p.Vorname,
                              .TypeItemUID = p.FremdteilnehmerUID,
                              .FactoryColor = -1,
                              .FactoryName = "Extern",
                              .[Function] = p.Funktion,
                              .NumberOfTasks = 0,
                              .ParticipantUID = p.FremdteilnehmerUID,
                              .ParticipationType = CType(p.Typ, TeilnehmerTypen),
                              .State = CType(p.Status, TerminTeilnahmeStatus),
                              .Type = ParticipantType.ForeignParticipant,
                              .MeetingUID = p.TerminUID
                          })
        End Function

        Private Function GetContactPersonParticipants(context As Entities) As IQueryable(Of Participant)
            ' Inner join: a customer participant whose contact person row is missing is left out.
            ' The e-mail address is set by WithEmailAddresses once the participants are loaded.
            Dim dtoParticipants = (From p In context.TerminKundenTeilnehmerSet
                                   Join y In context.AnsprechpartnerSet On p.AnsprechpartnerUID Equals _
                                                                           y.AnsprechpartnerUID
                                   Select New With {p, y})

            ' Department, factory and e-mail stay at the Participant defaults; TypeItemUID is the
            ' contact person id, which WithEmailAddresses and GetParticipations match on.
            Return dtoParticipants.Select(Function(x) New Participant With _
            {
                .TypeItemFoto = Nothing,
                .SortId = x.p.SortId,
                .TypeItemName = x.y.Rufname,
                .TypeItemUID = x.y.AnsprechpartnerUID,
                .[Function] = x.p.Funktion,
                .NumberOfTasks = 0,
                .ParticipantUID = x.p.TeilnehmerUID,
                .ParticipationType = CType(x.p.Typ, TeilnehmerTypen),
                .State = CType(x.p.Teilnahmestatus, TerminTeilnahmeStatus),
                .Type = ParticipantType.CustomerParticipant,
                .MeetingUID = x.p.TerminUID
            })
        End Function

        ''' <summary>
        ''' Sets each contact person participant's e-mail address: one contact row with Typ Mail for
        ''' that person, or Nothing when there is none. It is loaded after the participants, as the
        ''' MySQL provider can't translate a FirstOrDefault inside their projection.
        ''' </summary>
        Private Shared Function WithEmailAddresses(context As Entities, participants As List(Of Participant)) As List(Of Participant)
            ' All contact ids go into one list so that a single query, using the list's Contains,
            ' fetches every Mail row for them; an empty list still runs that query and returns the
            ' empty list.
            Dim contactIds = participants.Select(Function(x) x.TypeItemUID).ToList()
            Dim emails = context.AnsprechpartnerKontakteSet.Where(Function(cont) cont.Typ = KontaktTypen.Mail AndAlso contactIds.Contains(cont.AnsprechpartnerUID)).
                Select(Function(cont) New With {cont.AnsprechpartnerUID, cont.Kontakt}).ToList()
            For Each participant In participants
                ' Matched in memory. No order is applied, so a person with several Mail rows gets
                ' whichever the query returned first, and participants sharing a contact person
                ' get the same address.
                participant.EmailAddress = emails.Where(Function(x) x.AnsprechpartnerUID = participant.TypeItemUID).Select(Function(x) x.Kontakt).FirstOrDefault()
            Next
            Return participants
        End Function

        ''' <summary>
        ''' Discards all pending work without touching the database; SaveChanges() calls it only
        ''' after the commit succeeded.
        ''' </summary>
        Public Sub ClearChanges() Implements IParticipantsRepository.ClearChanges, Models.IRepository.ClearChanges
            _changedParticipants.Clear()
            _deletedParticipants.Clear()
            _newForeignParticipants.Clear()
            _newParticipants.Clear()
        End Sub

        ''' <summary>
        ''' Uses its own context: stages all pending work, commits it in one SaveChanges call, then
        ''' clears the sets.
        ''' </summary>
        Public Sub SaveChanges() Implements IParticipantsRepository.SaveChanges, Models.IRepository.SaveChanges
            Using context = _contextFactory()
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Not reached when the commit throws, so the pending changes stay and can be saved
                ' again.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' For a shared unit of work: only stages into the caller's context; committing it and
        ''' calling ClearChanges are left to the caller.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Stages without committing. A participant that is both new and marked as changed finds no
        ''' stored row in the update step and is then inserted with its current values.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            ' The count checks skip the queries each step would otherwise run.
            If _changedParticipants.Count > 0 Then
                SaveChangedParticipants(context)
            End If
            If _deletedParticipants.Count > 0 Then
                SaveDeletedParticipants(context)
            End If

            If _newForeignParticipants.Count > 0 OrElse _newParticipants.Count > 0 Then
                SaveNewParticipants(context)
            End If
        End Sub

        Private Sub SaveNewParticipants(context As Entities)
            ' Reads every existing id of the employee and customer tables so new ids can be
            ' checked against them; the cost grows with the tables.
            Dim employeesIDs = New HashSet(Of Guid)(context.TerminTeilnehmerSet.Select(Function(x) x.TerminTeilnehmerUID) _
                                                    .ToList)
            Dim customerIDs = New HashSet(Of Guid)(context.TerminKundenTeilnehmerSet.Select(Function(x) x.TeilnehmerUID) _
                                                   .ToList)
            Dim newDbParticipants As New List(Of TerminTeilnehmer)

            Dim newDbCustomerParticipants As New List(Of TerminKundenTeilnehmer)
            For Each participant In _newParticipants
                ' Assigns a new id while the participant has none or its id already exists in its
                ' kind's table; the id is written onto the caller's object, so it matches the
                ' stored row after saving.
                While (participant.ParticipantUID = Guid.Empty) OrElse
                       (participant.Type = ParticipantType.CustomerParticipant AndAlso customerIDs.Contains(participant.ParticipantUID)) OrElse
                       (participant.Type = ParticipantType.Employee AndAlso employeesIDs.Contains(participant.ParticipantUID))
                    participant.ParticipantUID = Guid.NewGuid
                End While
                ' Only employee and customer participants become rows here; a Participant of
                ' another type in _newParticipants gets an id but no row.
                Select Case participant.Type
                    Case ParticipantType.Employee
                        newDbParticipants.Add(CreateNewInternalParticipant(participant))
                    Case ParticipantType.CustomerParticipant
                        newDbCustomerParticipants.Add(CreateNewCustomerParticipant(participant))
                End Select

            Next

            Dim newDbForeignParticipants As New List(Of TerminFremdteilnehmer)
            ' Same id check for foreign participants, against a plain list of the stored ids.
            Dim foreignParticpantsIds = context.TerminFremdteilnehmerSet.Select(Function(x) x.FremdteilnehmerUID) _
                                                                        .ToList
            For Each participant In _newForeignParticipants
                While (participant.ParticipantUID = Guid.Empty) OrElse
                    (foreignParticpantsIds.Contains(participant.ParticipantUID))
                    participant.ParticipantUID = Guid.NewGuid
                End While
                newDbForeignParticipants.Add(CreateNewForeignParticipant(participant))
            Next

            ' Only staged; the rows reach the database when the context is committed.
            context.TerminTeilnehmerSet.AddRange(newDbParticipants)
            context.TerminKundenTeilnehmerSet.AddRange(newDbCustomerParticipants)
            context.TerminFremdteilnehmerSet.AddRange(newDbForeignParticipants)
        End Sub

        ''' <summary>
        ''' Shared mapping from the model to a new customer participant row; TypeItemUID becomes the
        ''' contact person id and the enum values are stored as their Integer values.
        ''' </summary>
        Public Shared Function CreateNewCustomerParticipant(ByVal participant As Participant) As TerminKundenTeilnehmer
            Return New TerminKundenTeilnehmer With {
                .AnsprechpartnerUID = participant.TypeItemUID,
                .Funktion = participant.Function,
                .SortId = participant.SortId,
                .TeilnehmerUID = participant.ParticipantUID,
                .Teilnahmestatus = CType(participant.State, Integer),
                .TerminUID = participant.MeetingUID,
                .Typ = CType(participant.ParticipationType, Integer)
            }
        End Function

        ''' <summary>
        ''' Same mapping for an employee row, with TypeItemUID as the employment id.
        ''' </summary>
        Public Shared Function CreateNewInternalParticipant(ByVal participant As Participant) As TerminTeilnehmer
            Dim participantInternal As New TerminTeilnehmer()

            participantInternal.BeschäftigungUID = participant.TypeItemUID
            participantInternal.Funktion = participant.Function
            participantInternal.SortId = participant.SortId
            participantInternal.TeilnahmeStatus = CType(participant.State, Integer)
            participantInternal.TerminTeilnehmerUID = participant.ParticipantUID
            participantInternal.TerminUID = participant.MeetingUID
            participantInternal.Typ = CType(participant.ParticipationType, Integer)

            Return participantInternal
        End Function

        ''' <summary>
        ''' Builds the foreign row from a pending foreign participant; GetParticipants also uses it
        ''' to show unsaved foreign participants, so a field added here appears in reads only if
        ''' GetForeignParticipants projects it too.
        ''' </summary>
        Public Shared Function CreateNewForeignParticipant(ByVal participant As ForeignParticipant) As _
                TerminFremdteilnehmer
            Return New TerminFremdteilnehmer With
            {
                .Email = participant.Email,
                .FremdteilnehmerUID = participant.ParticipantUID,
                .Funktion = participant.Function,
                .KdNr = participant.CustomerId,
                .Nachname = participant.LastName,
                .Notiz = participant.Note,
                .Status = CType(participant.State, Integer),
                .TelefonGeschäftlich = participant.TelefoneBusiness,
                .TelefonMobil = participant.TelefoneMobile,
                .TelefonPrivat = participant.TelefonePrivate,
                .TerminUID = participant.MeetingUID,
                .Typ = CType(participant.Type, Integer),
                .Vorname = participant.FirstName
            }
        End Function

        ''' <summary>
        ''' An id carries no kind, so each table is searched for all pending ids; an id matches a
        ''' row only in the table that holds it, and ids without a row remove nothing. Loading the
        ''' rows attaches them to the context, which RemoveRange then marks as deleted.
        ''' </summary>
        Private Sub SaveDeletedParticipants(context As Entities)
            context.TerminFremdteilnehmerSet.RemoveRange(context.TerminFremdteilnehmerSet _
                                                         .Where(Function(x) _
                                                                    _deletedParticipants.Contains(x.FremdteilnehmerUID)) _
                                                         .ToList)
            context.TerminTeilnehmerSet.RemoveRange(context.TerminTeilnehmerSet _
                                                         .Where(Function(x) _
                                                                    _deletedParticipants.Contains(x.TerminTeilnehmerUID)) _
                                                         .ToList)
            context.TerminKundenTeilnehmerSet.RemoveRange(context.TerminKundenTeilnehmerSet _
                                                         .Where(Function(x) _
                                                                    _deletedParticipants.Contains(x.TeilnehmerUID)) _
                                                         .ToList)
        End Sub

        ''' <summary>
        ''' Loads the stored rows for all changed ids, in three queries in total, then copies the
        ''' edited values onto each row by kind.
        ''' </summary>
        Private Sub SaveChangedParticipants(context As Entities)
            Dim changedParticipantsIds = _changedParticipants.Select(Function(x) x.ParticipantUID).ToList()

            Dim dbInternalParticipants = context.TerminTeilnehmerSet _
                                         .Where(Function(x) changedParticipantsIds.Contains(x.TerminTeilnehmerUID)) _
                                         .ToList()
            Dim dbForeignParticipants = context.TerminFremdteilnehmerSet _
                                        .Where(Function(x) changedParticipantsIds.Contains(x.FremdteilnehmerUID)) _
                                        .ToList()
            Dim dbCustomerParticipants = context.TerminKundenTeilnehmerSet _
                .Where(Function(x) changedParticipantsIds.Contains(x.TeilnehmerUID)).ToList()
            ' A participant whose row is not found, such as one not yet inserted, is passed on as
            ' Nothing and skipped by the update methods.
            For Each participant In _changedParticipants
                Select Case participant.Type
                    Case ParticipantType.Employee
                        UpdateInternalParticipant(participant,
                                          dbInternalParticipants _
                                              .FirstOrDefault(Function(x) x.TerminTeilnehmerUID = _
                                                                          participant.ParticipantUID))

                    Case ParticipantType.ForeignParticipant
                        UpdateForeignParticipant(participant,
                                         dbForeignParticipants _
                                             .FirstOrDefault(Function(x) x.FremdteilnehmerUID = _
                                                                         participant.ParticipantUID))

                    Case ParticipantType.CustomerParticipant
                        UpdateCustomerParticipant(participant,
                                         dbCustomerParticipants _
                                             .FirstOrDefault(Function(x) x.TeilnehmerUID = _
                                                                         participant.ParticipantUID))

                End Select

            Next

        End Sub

        ''' <summary>
        ''' Copies only function, sort order, state and participation type; the meeting and the
        ''' employment stay as stored.
        ''' </summary>
        Private Sub UpdateInternalParticipant(participant As Participant, dbParticipant As TerminTeilnehmer)
            If dbParticipant IsNot Nothing Then
                dbParticipant.Funktion = participant.Function
                dbParticipant.SortId = participant.SortId
                dbParticipant.TeilnahmeStatus = CType(participant.State, Integer)
                dbParticipant.Typ = CType(participant.ParticipationType, Integer)
            End If
        End Sub

        ''' <summary>
        ''' Foreign rows get function, status and type only; no sort order is written, and reads
        ''' give foreign participants a fixed 99.
        ''' </summary>
        Private Sub UpdateForeignParticipant(participant As Participant, dbParticipant As TerminFremdteilnehmer)
            If dbParticipant IsNot Nothing Then
                dbParticipant.Funktion = participant.Function
                dbParticipant.Status = CType(participant.State, Integer)
                dbParticipant.Typ = CType(participant.ParticipationType, Integer)
            End If
        End Sub

        ''' <summary>
        ''' Same fields as for an employee row; the meeting and the contact person stay as stored.
        ''' </summary>
        Private Sub UpdateCustomerParticipant(participant As Participant, dbParticipant As TerminKundenTeilnehmer)
            If dbParticipant IsNot Nothing Then
                dbParticipant.Funktion = participant.Function
                dbParticipant.SortId = participant.SortId
                dbParticipant.Teilnahmestatus = CType(participant.State, Integer)
                dbParticipant.Typ = CType(participant.ParticipationType, Integer)
            End If
        End Sub

    End Class

End Namespace
