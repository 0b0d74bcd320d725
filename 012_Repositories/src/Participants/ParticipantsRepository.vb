' Keeps pending participant inserts, edits and deletions in memory and writes them to the
' ObjektTeilnehmer table in one batch. Add, MarkAsChanged and Delete only update three pending
' sets. SaveChanges opens a fresh context from the factory, applies edits, then deletions, then
' inserts, commits, and clears the sets. GetParticipants merges stored rows with the pending
' in-memory objects so callers see unsaved edits. It also fills the display name and colour for
' employment and team participants from their linked tables.
Imports Models.Participants
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports System.Linq.Expressions
Imports System.Data.Entity

Namespace Participants
    <RepositoryComponent>
    Public Class ParticipantsRepository
        Implements IDataComponent
        Implements IParticipantsRepository

        ''' <summary>
        ''' Invoked once per save or read; each context it returns is disposed by the Using block
        ''' around that call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' _new and _changed hold the participant objects themselves, so edits made after queuing
        ''' are still written at save time; _deleted keeps only Ids because removal needs nothing
        ''' else.
        ''' </summary>
        Private _new As New HashSet(Of Participant)
        Private _changed As New HashSet(Of Participant)
        Private _deleted As New HashSet(Of Guid)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(participant As Participant) Implements IParticipantsRepository.Add
            ' Null is ignored, and a participant already queued as new gets no second entry.
            If participant Is Nothing OrElse _new.Contains(participant) Then Return
            _new.Add(participant)
        End Sub

        Public Sub MarkAsChanged(participant As Participant) Implements IParticipantsRepository.MarkAsChanged
            ' A new participant is inserted with its current values anyway, so it is not also
            ' queued as changed.
            If participant Is Nothing OrElse _new.Contains(participant) OrElse _changed.Contains(participant) Then Return
            _changed.Add(participant)
        End Sub

        Public Sub Delete(participant As Participant) Implements IParticipantsRepository.Delete
            If participant Is Nothing Then Return
            If _new.Remove(participant) Then Return ' if new then it will be deleted automaticaly
            ' Only the Id is kept; the row is looked up and removed by key at save time.
            _deleted.Add(participant.Id)
            _changed.Remove(participant) 'it could be that the user firts changed and then deleted the object 
        End Sub

        Public Sub SaveChanges() Implements IParticipantsRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                context.Database.Connection.Open()
                ' Pending work is only staged on the context here and written by
                ' context.SaveChanges; if that throws, ClearChanges is skipped and the pending
                ' sets stay as they were.
                Me.SaveChanges(context)
                context.SaveChanges()
                Me.ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' Here the caller owns the context: nothing is committed or cleared, so the caller has
            ' to save the context and call ClearChanges itself.
            Me.SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub ClearChanges() Implements IParticipantsRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Each step runs only when its set has entries, so a repository with nothing pending
            ' issues no queries.
            If _changed.Count > 0 Then SaveChangedParticipants(context)
            If _deleted.Count > 0 Then SaveDeletedParticipants(context)
            If _new.Count > 0 Then SaveNewParticipants(context)
        End Sub

        Private Sub SaveNewParticipants(context As Entities)
            ' The projection is lazy and runs once inside AddRange. An empty Id gets a fresh key
            ' first, so the participant and the entity share the same key.
            For Each p In _new
                If p.Id = Guid.Empty Then p.Id = Guid.NewGuid()
            Next
            Dim newItems = _new.Select(Function(p) New ObjektTeilnehmer With {
                                           .Funktion = p.Function,
                                           .ObjektTyp = p.ObjectTyp,
                                           .ObjektUID = p.ObjectId,
                                           .Rolle = p.Role,
                                           .SortId = p.SortId,
                                           .TeilnehmerTyp = p.Type,
                                           .TeilnehmerUID = p.TypeId,
                                           .ZuweisungUID = If(
                                               p.Id = Guid.Empty,
                                               Guid.NewGuid(),
                                               p.Id)
                                           })

            context.ObjektTeilnehmerSet.AddRange(newItems)
        End Sub

        Private Sub SaveChangedParticipants(context As Entities)
            ' ids is lazy and is translated into the SQL filter, so only the edited rows are
            ' loaded; ToDictionary throws if two rows share a ZuweisungUID.
            Dim ids = _changed.Select(Function(s) s.Id)
            Dim query = From s In context.ObjektTeilnehmerSet
                        Where ids.Contains(s.ZuweisungUID)
            Dim dict = query.ToDictionary(
                                Function(k) k.ZuweisungUID,
                                Function(v) v)
            Dim teilnehmer As ObjektTeilnehmer = Nothing

            For Each participant In _changed
                ' A participant with no stored row is skipped silently; otherwise the tracked
                ' entity's fields are overwritten and context.SaveChanges turns that into an
                ' update, while the key itself is left unchanged.
                If dict.TryGetValue(participant.Id, teilnehmer) Then
                    With teilnehmer
                        .Funktion = participant.Function
                        .ObjektTyp = participant.ObjectTyp
                        .ObjektUID = participant.ObjectId
                        .Rolle = participant.Role
                        .SortId = participant.SortId
                        .TeilnehmerTyp = participant.Type
                        .TeilnehmerUID = participant.TypeId
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedParticipants(context As Entities)
            ' RemoveRange enumerates the query, loading each matching row into the context and
            ' marking it deleted; Ids with no row are ignored.
            context.ObjektTeilnehmerSet.RemoveRange(From s In context.ObjektTeilnehmerSet Where _deleted.Contains(s.ZuweisungUID))
        End Sub

        Public Function GetParticipants(objectTyp As ParticipantObjectTyp, objectId As Guid) As IList(Of Participant) Implements IParticipantsRepository.GetParticipants
            Using context = _contextFactory.Invoke.SetAsReadOnly
                context.Database.Connection.Open()
                ' Stored rows that have pending edits or deletions are filtered out in the query,
                ' and the pending new and edited objects for the same object are added in memory.
                ' Example: stored A, B, C; B edited, C deleted, D added; the result is stored A
                ' plus in-memory B and D.
                Dim changedIds = _changed.Select(Function(c) c.Id)
                Dim notChanged As Expression(Of Func(Of Participant, Boolean)) =
                    Function(s) Not changedIds.Contains(s.Id) AndAlso Not _deleted.Contains(s.Id)
                Dim currentObject As Expression(Of Func(Of Participant, Boolean)) =
                    Function(s) s.ObjectTyp = objectTyp AndAlso s.ObjectId = objectId
                Dim dbParticipants = GetParticipants(context, ExpressionExtensions.[AndAlso](Of Func(Of Participant, Boolean))(currentObject, notChanged))
                ' Only the stored rows pass through SetParticipantData; the in-memory objects keep
                ' whatever TypeName and TypeColor they already carry.
                Dim newAndchanged = _new.Union(_changed).Where(Function(n) n.ObjectTyp = objectTyp AndAlso n.ObjectId = objectId)
                Return dbParticipants.Union(newAndchanged).ToList
            End Using
        End Function

        Private Function GetParticipants(context As Entities, query As Expression(Of Func(Of Participant, Boolean))) As IList(Of Participant)

            ' The filter is applied after the projection onto Participant, so predicates are
            ' written against Participant properties and still run in SQL; ToList materializes the
            ' rows before they are enriched.
            Dim result = (From participant In context.ObjektTeilnehmerSet
                          Select New Participant With
                        {.Function = participant.Funktion,
                         .Id = participant.ZuweisungUID,
                         .ObjectId = participant.ObjektUID,
                         .ObjectTyp = participant.ObjektTyp,
                         .Role = participant.Rolle,
                         .SortId = participant.SortId,
                         .Type = participant.TeilnehmerTyp,
                         .TypeId = participant.TeilnehmerUID
                        }).Where(query).ToList

            SetParticipantData(context, result)
            Return result
        End Function

        Private Sub SetParticipantData(context As Entities, participants As IList(Of Participant))
            ' Participants of any other type get no name or colour.
            Dim employeeParticipants = participants.Where(Function(s) s.Type = ParticipantType.Employment)
            Dim teamParticipants = participants.Where(Function(s) s.Type = ParticipantType.Team)
            SetEmploymentParticipantsData(context, employeeParticipants)
            SetTeamParticipantsData(context, teamParticipants)
        End Sub

        Private Sub SetEmploymentParticipantsData(context As Entities, employmentParticipants As IEnumerable(Of Participant))
            ' Both Where projections run over the materialized list, so each pass yields the same
            ' objects, and the assignments below reach the items returned to the caller.
            Dim ids = From s In employmentParticipants Select s.TypeId
            ' Each employment is joined to its employee to get the call name, while the colour
            ' comes from the employment row.
            Dim query = From employment In context.ADR_BeschäftigungenSet
                        Join employee In context.ADRSet
                        On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                        Where ids.Contains(employment.BeschäftigungUID)
                        Select New ParticipantLinkData With
                        {.Id = employment.BeschäftigungUID,
                         .Color = employment.Farbe,
                         .Name = employee.Rufname
                        }
            ' ToDictionary throws on duplicate employment Ids. An employment without a matching
            ' employee drops out of the inner join, so its participant keeps TypeName and
            ' TypeColor unset.
            Dim result = query.ToDictionary(Function(k) k.Id, Function(v) v)
            Dim participantLink As ParticipantLinkData = Nothing
            For Each employmentParticipant In employmentParticipants
                If result.TryGetValue(employmentParticipant.TypeId, participantLink) Then
                    employmentParticipant.TypeName = participantLink.Name
                    employmentParticipant.TypeColor = participantLink.Color
                End If
            Next
        End Sub

        Private Sub SetTeamParticipantsData(context As Entities, teamParticipants As IEnumerable(Of Participant))
            Dim ids = From s In teamParticipants Select s.TypeId
            ' Team rows supply both name and colour directly, so no join is needed.
            Dim query = From team In context.FST_TeamsSet
                        Where ids.Contains(team.TeamUID)
                        Select New ParticipantLinkData With
                        {
                         .Color = team.Farbe,
                         .Id = team.TeamUID,
                         .Name = team.Bezeichnung
                        }
            Dim result = query.ToDictionary(Function(k) k.Id, Function(v) v)
            Dim participantLink As ParticipantLinkData = Nothing
            For Each teamParticipant In teamParticipants
                ' Participants whose team is not found keep TypeName and TypeColor untouched.
                If result.TryGetValue(teamParticipant.TypeId, participantLink) Then
                    teamParticipant.TypeName = participantLink.Name
                    teamParticipant.TypeColor = participantLink.Color
                End If
            Next
        End Sub

        ''' <summary>
        ''' Plain carrier for the projected rows, letting the lookups load only Id, name and colour
        ''' instead of whole entities.
        ''' </summary>
        Private Class ParticipantLinkData
            Public Property Id As Guid
            Public Property Name As String
            Public Property Color As Integer
        End Class

    End Class
End Namespace
