' Copies a meeting's participants and agenda items (tops) onto another meeting through Entity
' Framework, in two phases. Each copy call reads the source rows on a read-only context and builds
' new entity instances with fresh keys that point at the target meeting. It keeps these in private
' fields as pending data and exposes view models built from them through the base class's
' Participants and Tops. SaveDataAsync then adds the chosen pending sets to a second, new context,
' commits them in one SaveChangesAsync call and clears the pending state. The copy calls must
' therefore run before the save on the same executor instance.
Imports System.Data.Entity
Imports System.Reflection
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.MeetingManagement
Imports ParticipantType = Models.MeetingManagement.ParticipantType
Imports ViewModels.MeetingManagement.Commands

Namespace Meetings

''' <summary>
''' Holds only the context factory. Every executor it hands out gets that factory but keeps its own
''' pending state.
''' </summary>
Public Class CopyMeetingDataCommand

    Implements ICopyMeetingDataCommand

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))

        _contextFactory = contextFactory

    End Sub

    ''' <summary>
    ''' Returns a new executor on each call, so pending copies from one copy-and-save sequence never
    ''' reach another.
    ''' </summary>
    Public Function GetCopyMeetingDataExecutor() As CopyMeetingDataExecutor Implements ICopyMeetingDataCommand.GetCopyMeetingDataExecutor

        Return New DBCopyMeetingDataExecutor(_contextFactory)

    End Function

    ''' <summary>
    ''' Its fields carry the pending new rows from the copy calls to SaveDataAsync. Clear empties
    ''' them, and so does a successful save.
    ''' </summary>
    Private Class DBCopyMeetingDataExecutor

        Inherits CopyMeetingDataExecutor

        Private _contextFactory As Func(Of Entities)

#Region "Participants"

        ''' <summary>
        ''' Open generic ICollection(Of T), taken from a closed construction. Properties whose
        ''' generic definition matches it are left out of every reflection copy.
        ''' </summary>
        Private _generalExceptedEntityTypes As Type() = {
            GetType(ICollection(Of Object)).GetGenericTypeDefinition()}

        ''' <summary>
        ''' Pending copies for the three participant kinds, held in this and the next two fields.
        ''' They are Nothing until CopyParticipantsAsync succeeds and again after Clear.
        ''' </summary>
        Private _newParticipants As IEnumerable(Of TerminTeilnehmer)

        Private _newForeignParticipants As IEnumerable(Of TerminFremdteilnehmer)

        Private _newCustomerParticipants As IEnumerable(Of TerminKundenTeilnehmer)

#End Region

#Region "Tops"

        ''' <summary>
        ''' Pending copied tops. CopyTopsAsync sets this field and Clear resets it.
        ''' </summary>
        Private _newTops As IEnumerable(Of TerminTops)

#End Region

        Public Sub New(contextFactory As Func(Of Entities))

            _contextFactory = contextFactory

        End Sub

#Region "Participants"

        ''' <summary>
        ''' Builds the filter shared by all four reflection copies. A property is kept unless its
        ''' type's generic definition is ICollection(Of T) or its getter is virtual (Overridable).
        ''' AndAlso binds tighter than OrElse, so the test reads Not((generic AndAlso collection)
        ''' OrElse virtual). For example, a String property with a non-virtual getter passes, while
        ''' an Overridable property of any type is skipped.
        ''' </summary>
        Private Function GetGeneralExceptedEntityTypesQuery() As Func(Of PropertyInfo, Boolean)

            Return _
                Function(s)
                    Return Not (s.PropertyType.IsGenericType _
                                AndAlso _generalExceptedEntityTypes.Contains(s.PropertyType.GetGenericTypeDefinition) _
                                OrElse s.GetGetMethod().IsVirtual)
                End Function

        End Function

        ''' <summary>
        ''' Loads the source meeting's three participant kinds and turns each list into fresh copies
        ''' for the target meeting. The result keeps the same order: employees, foreign
        ''' participants, customer participants.
        ''' </summary>
        Private Function GetNewParticipants(context As Entities, sourceId As Guid, targetId As Guid) _
            As (IEnumerable(Of TerminTeilnehmer), IEnumerable(Of TerminFremdteilnehmer), IEnumerable(Of TerminKundenTeilnehmer))

            Dim sourceParticipants = GetSourceParticipants(context, sourceId)

            Return (GetNewParticipants(targetId, sourceParticipants.Item1),
                    GetNewForeignParticipants(targetId, sourceParticipants.Item2),
                    GetNewCustomerParticipants(targetId, sourceParticipants.Item3))

        End Function

        ''' <summary>
        ''' Builds the display list from the new participant entities, so MeetingUID is the target
        ''' meeting and ParticipantUID the new key. Employee and customer rows need names from other
        ''' tables, so each group's keys are collected and fetched in one query. Foreign rows carry
        ''' their own names.
        ''' </summary>
        Private Function GetParticipants(context As Entities,
                                         Participants As (IEnumerable(Of TerminTeilnehmer),
                                                          IEnumerable(Of TerminFremdteilnehmer),
                                                          IEnumerable(Of TerminKundenTeilnehmer))) _
            As IEnumerable(Of Participant)

            ' A deferred sequence over an in-memory list. Inside the query below, Contains becomes
            ' an IN-list filter on employment keys, and an empty list matches no rows.
            Dim ids = Participants.Item1.Select(Function(s) s.BeschäftigungUID)

            ' Joins each employment to its employee and takes the first photo row for that
            ' employee. Image is Nothing when the employee has no photo. ToList runs the query
            ' while the context is still open.
            Dim employments =
                (From employment In context.ADR_BeschäftigungenSet
                 Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                 Let image = context.ADR_FotosSet.FirstOrDefault(Function(s) s.MitarbeiterUID = employee.MitarbeiterUID)
                 Where ids.Contains(employment.BeschäftigungUID)
                 Select
                     employment.BeschäftigungUID,
                     employee.Rufname,
                     employee.Kürzel,
                     Image = If(image Is Nothing, Nothing, image.FotoGroß)).ToList()

            ' An in-memory inner join. An employee participant whose employment key is absent from
            ' the fetched rows gets no Participant entry.
            Dim employeeParticipants =
                    (From participant In Participants.Item1
                     Join employment In employments On participant.BeschäftigungUID Equals employment.BeschäftigungUID
                     Select
                         New Participant With
                         {
                             .Function = participant.Funktion,
                             .MeetingUID = participant.TerminUID,
                             .ParticipantUID = participant.TerminTeilnehmerUID,
                             .ParticipationType = CType(participant.Typ, TeilnehmerTypen),
                             .SortId = participant.SortId,
                             .State = CType(participant.TeilnahmeStatus, TerminTeilnahmeStatus),
                             .Type = ParticipantType.Employee,
                             .TypeItemFoto = employment.Image,
                             .TypeItemName = employment.Rufname,
                             .TypeItemShortName = employment.Kürzel,
                             .TypeItemUID = employment.BeschäftigungUID
                         }).ToList()

            ' Foreign participants need no lookup. SortId comes from KdNr, and the name is the
            ' first name, a space and the last name. An empty first name still leaves the leading
            ' space.
            Dim foreigns =
                    (From participant In Participants.Item2
                     Select
                         New Participant With
                         {
                             .Function = participant.Funktion,
                             .MeetingUID = participant.TerminUID,
                             .ParticipantUID = participant.FremdteilnehmerUID,
                             .ParticipationType = CType(participant.Typ, TeilnehmerTypen),
                             .State = CType(participant.Status, TerminTeilnahmeStatus),
                             .SortId = participant.KdNr,
                             .Type = ParticipantType.Foreign,
                             .TypeItemName = participant.Vorname & " " & participant.Nachname,
                             .TypeItemShortName = participant.Nachname,
                             .TypeItemUID = participant.FremdteilnehmerUID
                         }).ToList()

            Dim partnerIds = Participants.Item3.Select(Function(s) s.AnsprechpartnerUID)

            ' Fetches contact-partner names in one query for all customer participants' partner
            ' keys.
            Dim partners = (From partner In context.AnsprechpartnerSet
                            Where partnerIds.Contains(partner.AnsprechpartnerUID)
                            Select partner.AnsprechpartnerUID,
                                partner.Vorname,
                                partner.Nachname).ToList()

            ' Another inner join: a customer participant whose partner row was not found is
            ' dropped.
            Dim customers = (From participant In Participants.Item3
                             Join partner In partners On participant.AnsprechpartnerUID Equals partner.AnsprechpartnerUID
                             Select
                                 New Participant With
                                 {
                                    .SortId = participant.SortId,
                                    .State = CType(participant.Teilnahmestatus, TerminTeilnahmeStatus),
                                    .ParticipationType = CType(participant.Typ, TeilnehmerTypen),
                                    .MeetingUID = participant.TerminUID,
                                    .ParticipantUID = participant.TeilnehmerUID,
                                    .Function = participant.Funktion,
                                    .Type = ParticipantType.Customer,
                                    .TypeItemName = partner.Vorname & " " & partner.Nachname,
                                    .TypeItemShortName = partner.Nachname,
                                    .TypeItemUID = partner.AnsprechpartnerUID
                                 }).ToList()

            ' Union concatenates the groups with employees first and drops elements that the
            ' Participant type's equality deems equal. It is deferred, but it runs over
            ' materialized lists, so enumerating it after the context is disposed issues no query.
            Return employeeParticipants _
                .Union(foreigns) _
                .Union(customers)

        End Function

        ''' <summary>
        ''' Copies each employee participant onto a new entity whose key gets a new Guid and whose
        ''' TerminUID is the target meeting. Both names are excluded from the reflected list so the
        ''' loop cannot overwrite them with source values. Every other property that passes the
        ''' shared filter is copied as is, so the copy refers to the same employment as its source.
        ''' Empty input gives an empty list.
        ''' </summary>
        Private Function GetNewParticipants(targetId As Guid, Participants As IEnumerable(Of TerminTeilnehmer)) _
            As IEnumerable(Of TerminTeilnehmer)

            Dim ignoreProperties = {NameOf(TerminTeilnehmer.TerminTeilnehmerUID), NameOf(TerminTeilnehmer.TerminUID)}
            Dim props = GetType(TerminTeilnehmer) _
                            .GetProperties() _
                            .Where(Function(s) Not ignoreProperties.Contains(s.Name)) _
                            .Where(GetGeneralExceptedEntityTypesQuery())

            Dim result = New List(Of TerminTeilnehmer)

            For Each participant In Participants

                Dim target = New TerminTeilnehmer With {.TerminTeilnehmerUID = Guid.NewGuid(), .TerminUID = targetId}

                For Each copyProperty In props

                    ' Assigns values as they are. A reference-typed value ends up shared by source
                    ' and copy, not cloned.
                    copyProperty.SetValue(target, copyProperty.GetValue(participant))

                Next

                result.Add(target)

            Next

            Return result

        End Function

        ''' <summary>
        ''' Follows the same scheme as the employee copy, with FremdteilnehmerUID as the key that
        ''' gets a new Guid.
        ''' </summary>
        Private Function GetNewForeignParticipants(targetId As Guid, ForeignParticipants As IEnumerable(Of _
                                                  TerminFremdteilnehmer)) _
            As IEnumerable(Of TerminFremdteilnehmer)

            Dim propertyNames = {
                    NameOf(TerminFremdteilnehmer.FremdteilnehmerUID),
                    NameOf(TerminFremdteilnehmer.TerminUID)
                }
            Dim props = GetType(TerminFremdteilnehmer) _
                            .GetProperties() _
                            .Where(Function(s) Not propertyNames.Contains(s.Name)) _
                            .Where(GetGeneralExceptedEntityTypesQuery())

            Dim result = New List(Of TerminFremdteilnehmer)

            For Each participant In ForeignParticipants

                Dim target = New TerminFremdteilnehmer() With {.FremdteilnehmerUID = Guid.NewGuid(), .TerminUID = targetId}

                For Each copyProperty In props

                    copyProperty.SetValue(target, copyProperty.GetValue(participant))

                Next

                result.Add(target)

            Next

            Return result

        End Function

        ''' <summary>
        ''' Follows the same scheme again, with TeilnehmerUID as the regenerated key.
        ''' </summary>
        Private Function GetNewCustomerParticipants(targetId As Guid, CustomerParticipants As IEnumerable(Of _
                                                   TerminKundenTeilnehmer)) _
            As IEnumerable(Of TerminKundenTeilnehmer)

            Dim propertyNames = {NameOf(TerminKundenTeilnehmer.TeilnehmerUID), NameOf(TerminKundenTeilnehmer.TerminUID)}
            Dim props =
                    GetType(TerminKundenTeilnehmer) _
                        .GetProperties() _
                        .Where(Function(s) Not propertyNames.Contains(s.Name)) _
                        .Where(GetGeneralExceptedEntityTypesQuery())

            Dim result = New List(Of TerminKundenTeilnehmer)

            For Each participant In CustomerParticipants

                Dim target = New TerminKundenTeilnehmer() With {.TeilnehmerUID = Guid.NewGuid(), .TerminUID = targetId}

                For Each copyProperty In props

                    copyProperty.SetValue(target, copyProperty.GetValue(participant))

                Next

                result.Add(target)

            Next

            Return result

        End Function

        ''' <summary>
        ''' Runs three queries filtered on the source meeting, each materialized with ToList. A
        ''' meeting without participants yields three empty lists, which produce empty copies.
        ''' </summary>
        Private Function GetSourceParticipants(context As Entities, sourceMeetingId As Guid) As (
                                     IEnumerable(Of TerminTeilnehmer),
                                     IEnumerable(Of TerminFremdteilnehmer),
                                     IEnumerable(Of TerminKundenTeilnehmer))

            Dim Participants = (From participant In context.TerminTeilnehmerSet
                                Where participant.TerminUID = sourceMeetingId
                                ).ToList()

            Dim ForeignParticipants = (From participant In context.TerminFremdteilnehmerSet
                                       Where participant.TerminUID = sourceMeetingId
                                       ).ToList()

            Dim CustomerParticipants = (From participant In context.TerminKundenTeilnehmerSet
                                        Where participant.TerminUID = sourceMeetingId
                                        ).ToList()

            Return (Participants, ForeignParticipants, CustomerParticipants)

        End Function

        ''' <summary>
        ''' Drops the pending participant copies, so SaveNewParticipants then adds nothing.
        ''' </summary>
        Private Sub ClearNewParticipants()

            _newParticipants = Nothing
            _newForeignParticipants = Nothing
            _newCustomerParticipants = Nothing

        End Sub

        ''' <summary>
        ''' Adds pending copies to the given context for insertion. A field that is Nothing, because
        ''' nothing was copied yet or it was cleared, adds nothing.
        ''' </summary>
        Private Sub SaveNewParticipants(context As Entities)

            If Not _newParticipants Is Nothing Then context.TerminTeilnehmerSet.AddRange(_newParticipants)
            If Not _newForeignParticipants Is Nothing Then context.TerminFremdteilnehmerSet.AddRange(_newForeignParticipants)
            If Not _newCustomerParticipants Is Nothing Then _
                context.TerminKundenTeilnehmerSet.AddRange(_newCustomerParticipants)

        End Sub

#End Region

#Region "Tops"

        ''' <summary>
        ''' Maps top entities to view models, and a root top whose ParentTopUID is Nothing gets
        ''' ParentUID Guid.Empty. The result is a deferred query, so each enumeration builds new
        ''' MeetingTop objects from the underlying list.
        ''' </summary>
        Private Function GetTops(dbTops As IEnumerable(Of TerminTops)) As IEnumerable(Of MeetingTop)

            Return From top In dbTops
                   Select New MeetingTop With
                          {
                              .Color = top.Farbe,
                              .Comment = top.Kommentar,
                              .CreatedAt = top.ErstelltAm,
                              .CreatorUID = top.ErstelltVon,
                              .MeetingUID = top.TerminUID,
                              .ParentUID = If(top.ParentTopUID, Guid.Empty),
                              .Priority = top.Prio,
                              .Shortname = top.Kürzel,
                              .SortId = top.SortId,
                              .State = CType(top.Status, TerminAgendaStatus),
                              .Text = top.Text,
                              .Title = top.Titel,
                              .TopUID = top.TerminTopUID
                          }

        End Function

        ''' <summary>
        ''' Copies tops onto the target meeting with new keys and remaps parent links to those keys.
        ''' For example, source root A and its child B become A' and B', and B' gets ParentTopUID
        ''' A'. ParentTopUID is excluded from reflection, like the key and meeting id, because
        ''' copying it would put back the source parent's key. ToDictionary throws if two source
        ''' tops share a key.
        ''' </summary>
        Private Function GetNewTops(targetId As Guid, sourceTops As IEnumerable(Of TerminTops)) As IEnumerable(Of TerminTops)

            Dim ignoreProperties = {NameOf(TerminTops.TerminTopUID), NameOf(TerminTops.TerminUID), NameOf(TerminTops.ParentTopUID)}
            Dim props = GetType(TerminTops) _
                        .GetProperties() _
                        .Where(Function(p) Not ignoreProperties.Contains(p.Name)) _
                        .Where(GetGeneralExceptedEntityTypesQuery())

            Dim result = New List(Of TerminTops)
            ' Every source key gets its new key before any top is copied, so a top finds its
            ' parent's new key at every depth, whatever the order. If the parent is not among the
            ' source tops, the copy keeps ParentTopUID unset.
            Dim guidRefs = sourceTops.ToDictionary(Function(s) s.TerminTopUID, Function(s) Guid.NewGuid())

            ' Roots sort first because False orders before True.
            For Each top In sourceTops.OrderBy(Function(s) s.ParentTopUID.HasValue)

                ' Takes the key from the map, so it matches the parent key that any child copy
                ' resolves for this top.
                Dim target = New TerminTops() With {.TerminTopUID = guidRefs(top.TerminTopUID), .TerminUID = targetId}

                Dim parent = Guid.Empty
                If top.ParentTopUID.HasValue AndAlso guidRefs.TryGetValue(top.ParentTopUID.Value, parent) Then target.ParentTopUID = parent

                For Each copyProperty In props

                    copyProperty.SetValue(target, copyProperty.GetValue(top))

                Next

                result.Add(target)

            Next

            Return result

        End Function

        ''' <summary>
        ''' Materialized so the rows stay usable after the task returns and the context is disposed.
        ''' </summary>
        Private Function GetSourceTops(context As Entities, sourceId As Guid) As IEnumerable(Of TerminTops)

            Return (From top In context.TerminTopsSet
                    Where top.TerminUID = sourceId).ToList

        End Function

        Private Sub ClearNewTops()

            _newTops = Nothing

        End Sub

        ''' <summary>
        ''' Adds the pending tops, if any, to the context for insertion.
        ''' </summary>
        Private Sub SaveNewTops(context As Entities)

            If Not _newTops Is Nothing Then context.TerminTopsSet.AddRange(_newTops)

        End Sub

#End Region


        ''' <summary>
        ''' Reads on a context marked read-only, then keeps the copies as pending state. The Await
        ''' sits inside the Using, so the context is disposed only after the background work
        ''' completes.
        ''' </summary>
        Public Overrides Async Function CopyParticipantsAsync(sourceId As Guid, targetId As Guid) As Task

            Using context = _contextFactory()

                context.SetAsReadOnly()

                ' Opening the connection explicitly makes Entity Framework keep it open across the
                ' several queries below instead of opening and closing it for each one.
                context.Database.Connection.Open()

                ' Runs the synchronous queries on a thread-pool task. ConfigureAwait(False) lets
                ' the remaining code resume on any thread.
                Dim result = Await Task.Factory.
                             StartNew(Function()
                                          Dim newParticipants = GetNewParticipants(context, sourceId, targetId)
                                          Dim participants = GetParticipants(context, newParticipants)

                                          Return Tuple.Create(newParticipants, participants)
                                      End Function).
                             ConfigureAwait(False)

                ' The fields are assigned only after both steps succeed. If either step throws,
                ' earlier pending values stay unchanged.
                _newParticipants = result.Item1.Item1
                _newForeignParticipants = result.Item1.Item2
                _newCustomerParticipants = result.Item1.Item3
                ' Participants is a base-class property, and it receives the display list built
                ' from the new entities.
                Participants = result.Item2

            End Using

        End Function

        ''' <summary>
        ''' Follows the same pattern as CopyParticipantsAsync. GetTops receives the new tops, so the
        ''' view models show target keys and remapped parents.
        ''' </summary>
        Public Overrides Async Function CopyTopsAsync(sourceId As Guid, targetId As Guid) As Task

            Using context = _contextFactory()

                context.SetAsReadOnly()

                context.Database.Connection.Open()

                Dim result = Await Task.Factory.
                             StartNew(Function()
                                          Dim sourceTops = GetSourceTops(context, sourceId)
                                          Dim newTops = GetNewTops(targetId, sourceTops)

                                          Return Tuple.Create(newTops, GetTops(newTops))
                                      End Function).
                             ConfigureAwait(False)

                _newTops = result.Item1

                Tops = result.Item2

            End Using

        End Function

        ''' <summary>
        ''' Writes on a fresh context without the read-only setting. The flags choose which pending
        ''' sets are added, and all of them go in one SaveChangesAsync call.
        ''' </summary>
        Public Overrides Async Function SaveDataAsync(participants As Boolean, tops As Boolean) As Task

            Using context = _contextFactory()

                context.Database.Connection.Open()

                ' The pending entities were created with New and never attached, so AddRange marks
                ' them all as new rows.
                Await Task.Factory.StartNew(Sub()
                                                If participants Then SaveNewParticipants(context)
                                                If tops Then SaveNewTops(context)
                                            End Sub) _
                          .ConfigureAwait(False)

                Await context.SaveChangesAsync() _
                         .ConfigureAwait(False)

                ' Runs only after a successful save, so a failed save keeps the pending copies for
                ' another attempt. Clear empties both sets whatever the flags were:
                ' SaveDataAsync(True, False) also discards pending tops.
                Clear()

            End Using

        End Function

        ''' <summary>
        ''' Resets both pending sets, so a following save adds nothing until another copy call runs.
        ''' </summary>
        Public Overrides Sub Clear()

            ClearNewParticipants()
            ClearNewTops()

        End Sub

    End Class

End Class

End Namespace
