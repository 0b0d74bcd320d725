' Keeps unsaved additions, edits and deletions of meeting polls in memory and writes them to the
' database as one batch. GetPoll and GetMeetingPolls lay these pending sets over the stored rows,
' so callers see their unsaved state. Each read and each standalone save takes a new context from
' the factory. SaveChanges applies edits, then deletions, then inserts to one context, and clears
' the pending sets only once the database save has succeeded.
Option Explicit On
Option Strict On

Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.MeetingManagement

Namespace MeetingManagement

    <RepositoryComponent>
    Public Class MeetingPollsRepository
        Implements IMeetingPollsRepository, IDataComponent

        ''' <summary>
        ''' Called once per read or standalone save; each Using block disposes the context it
        ''' returns.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Changed and new polls are held as objects, matched by the poll's own equality; deletions
        ''' need only the ID.
        ''' </summary>
        Private _changedPolls As New HashSet(Of MeetingPoll)
        Private _deletedPolls As New HashSet(Of Guid)
        Private _newPolls As New HashSet(Of MeetingPoll)

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        Public Sub Add(poll As MeetingPoll) Implements IMeetingPollsRepository.Add

            If poll IsNot Nothing AndAlso Not _newPolls.Contains(poll) Then
                _newPolls.Add(poll)
            End If
        End Sub

        Public Sub Delete(poll As MeetingPoll) Implements IMeetingPollsRepository.Delete
            If poll IsNot Nothing Then
                ' A poll that was only added in memory is simply dropped and never reaches the
                ' database; a stored poll is queued for deletion by its PollUID.
                If _newPolls.Contains(poll) Then
                    _newPolls.Remove(poll)
                Else
                    _deletedPolls.Add(poll.PollUID)
                End If

                ' Removing it from the changed set keeps SaveChangedPolls from writing edits to a
                ' row that is being deleted.
                _changedPolls.Remove(poll)
            End If
        End Sub

        Public Sub MarkAsChanged(poll As MeetingPoll) Implements IMeetingPollsRepository.MarkAsChanged
            If poll IsNot Nothing AndAlso Not _changedPolls.Contains(poll) Then
                _changedPolls.Add(poll)
            End If
        End Sub

        Public Function GetPoll(id As Guid) As MeetingPoll Implements IMeetingPollsRepository.GetPoll
            ' Wir suchen zunächst in den geänderten und neuen Umfragen, da diese noch nicht gespeichert wurden
            Dim result = _changedPolls.FirstOrDefault(Function(x) x.PollUID = id)

            If result Is Nothing Then
                result = _newPolls.FirstOrDefault(Function(x) x.PollUID = id)
            End If

            ' A deleted ID skips the database, so the result stays Nothing; an ID found nowhere
            ' also returns Nothing.
            If result Is Nothing AndAlso Not _deletedPolls.Contains(id) Then
                Using context = _contextFactory()
                    result = (From x In GetPolls(context)
                              Where x.PollUID = id).
                             FirstOrDefault
                End Using
            End If

            Return result
        End Function

        Public Function GetMeetingPolls(meetingId As Guid) As IEnumerable(Of MeetingPoll) Implements IMeetingPollsRepository.GetMeetingPolls
            Dim result As List(Of MeetingPoll)

            Using context = _contextFactory()

                context.SetAsReadOnly()

                ' Every ID held in memory is excluded from the query, so the in-memory copy
                ' replaces the stored row and deleted polls do not reappear. Example: stored polls
                ' A and B belong to meeting M, and B is changed to meeting N; the query returns
                ' only A, and the filter below also drops B, so the result is A.
                Dim pendingIds = _changedPolls.Select(Function(p) p.PollUID).
                              Union(_newPolls.Select(Function(p) p.PollUID)).
                              Union(_deletedPolls)

                result = (From x In GetPolls(context)
                         Where Not pendingIds.Contains(x.PollUID) AndAlso
                               x.MeetingUID = meetingId
                         ).
                         ToList
            End Using

            ' Wir suchen in den geänderten und neuen Umfragen, da sich ggf. neue Reihenfolge oder neuer Termin ergeben hat
            Dim changed = (From x In _changedPolls.Union(_newPolls)
                          Where Not _deletedPolls.Contains(x.PollUID) AndAlso
                                x.MeetingUID = meetingId)

            ' In-memory polls are appended after the stored ones, so the list is not ordered by
            ' SortId.
            result.AddRange(changed)

            Return result
        End Function

        ''' <summary>
        ''' Kept as IQueryable so callers' Where clauses become part of the database query; the
        ''' stored integer method is cast to the enum.
        ''' </summary>
        Private Function GetPolls(context As Entities) As IQueryable(Of MeetingPoll)
            Return From x In context.TerminabstimmungenSet
                   Select New MeetingPoll With
                   {
                       .MeetingUID = x.TerminUID,
                       .Method = CType(x.Methode, Terminabstimmungsmethoden),
                       .Name = x.Titel,
                       .PollUID = x.AbstimmungUID,
                       .SortId = x.SortId,
                       .TopUID = x.TopUID
                   }
        End Function

        Public Sub ClearChanges() Implements IMeetingPollsRepository.ClearChanges, IRepository.ClearChanges
            _changedPolls.Clear()
            _deletedPolls.Clear()
            _newPolls.Clear()
        End Sub

        Public Sub SaveChanges() Implements IMeetingPollsRepository.SaveChanges, IRepository.SaveChanges
            Using context = _contextFactory()
                ' An explicitly opened connection stays open for the life of the context, so the
                ' helper queries and the final save share it.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only if context.SaveChanges did not throw, so a failed save keeps the
                ' pending changes.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Only stages changes on the shared context; the caller must save that context, and this
        ''' overload does not clear the pending sets.
        ''' </summary>
        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Each step is skipped when its set is empty, which avoids a needless query.
            If _changedPolls.Count > 0 Then
                SaveChangedPolls(context)
            End If

            If _deletedPolls.Count > 0 Then
                SaveDeletedPolls(context)
            End If

            If _newPolls.Count > 0 Then
                SaveNewPolls(context)
            End If
        End Sub

        Private Sub SaveChangedPolls(context As Entities)
            Dim changed = _changedPolls.Select(Function(x) x.PollUID)
            ' Loads only the rows whose IDs were changed; a poll whose row no longer exists is
            ' skipped without error.
            Dim dbPolls = (From x In context.TerminabstimmungenSet
                           Where changed.Contains(x.AbstimmungUID)).
                          ToDictionary(Function(x) x.AbstimmungUID, Function(x) x)
            Dim dbPoll As Terminabstimmungen = Nothing

            For Each poll In _changedPolls
                If dbPolls.TryGetValue(poll.PollUID, dbPoll) Then
                    dbPoll.Methode = CInt(poll.Method)
                    dbPoll.SortId = poll.SortId
                    dbPoll.Titel = poll.Name
                    dbPoll.TopUID = poll.TopUID
                    dbPoll.TerminUID = poll.MeetingUID
                End If

            Next
        End Sub

        Private Sub SaveDeletedPolls(context As Entities)
            ' Rows are loaded and then removed; IDs that have no row are ignored.
            context.TerminabstimmungenSet.RemoveRange((From x In context.TerminabstimmungenSet
                                                       Where _deletedPolls.Contains(x.AbstimmungUID)).
                                                       ToList)
        End Sub

        Private Sub SaveNewPolls(context As Entities)
            ' The query runs only when AddRange enumerates it, creating one entity per new poll
            ' keyed by the poll's own PollUID.
            Dim newDbPolls = From x In _newPolls
                             Select New Terminabstimmungen With
                             {
                                 .AbstimmungUID = x.PollUID,
                                 .Methode = CInt(x.Method),
                                 .SortId = x.SortId,
                                 .TerminUID = x.MeetingUID,
                                 .Titel = x.Name,
                                 .TopUID = x.TopUID
                             }

            context.TerminabstimmungenSet.AddRange(newDbPolls)
        End Sub

    End Class

End Namespace
