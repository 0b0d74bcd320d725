' Keeps new, changed and deleted poll votes in memory until they are saved, and merges those
' pending edits with votes read from the database. Reads combine three queries, one per
' participant type, each joining the vote table to a different person table to fill in the
' participant's display name. Saving applies changed, deleted, then new votes to an Entities
' context, either one the repository creates or one a caller passes in. Only the parameterless
' SaveChanges commits to the database and then clears the pending sets.
Imports ExtensionMethods
Imports Lorvator.DataModels
Imports Models
Imports Models.MeetingManagement

Namespace MeetingManagement

  <RepositoryComponent>
  Partial Public Class MeetingPollVotesRepository
    Implements IMeetingPollVotesRepository, IDataComponent

    ''' <summary>
    ''' Each read or save invokes this factory for a fresh context and disposes it in a Using block.
    ''' </summary>
    Private _contextFactory As Func(Of HumanResources.Entities)

    ''' <summary>
    ''' Votes whose stored row must be overwritten on save; membership follows PollVote's own
    ''' equality.
    ''' </summary>
    Private _changedVotes As HashSet(Of PollVote) = New HashSet(Of PollVote)

    ''' <summary>
    ''' Only ids are kept, because deletion needs nothing else to exclude rows from reads and remove
    ''' them on save.
    ''' </summary>
    Private _deletedVotes As HashSet(Of Guid) = New HashSet(Of Guid)

    ''' <summary>
    ''' Votes with no stored row yet; they become inserts on save.
    ''' </summary>
    Private _newVotes As HashSet(Of PollVote) = New HashSet(Of PollVote)

    Sub New(contextFactory As Func(Of HumanResources.Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

      _contextFactory = contextFactory
    End Sub

    Public Sub Add(vote As PollVote) Implements IMeetingPollVotesRepository.Add
      ' Nothing and votes already pending are ignored, so adding twice queues one insert.
      If vote Is Nothing OrElse _newVotes.Contains(vote) Then Return

      _newVotes.Add(vote)
    End Sub

    Public Sub Delete(vote As PollVote) Implements IMeetingPollVotesRepository.Delete
      If vote Is Nothing Then Return

      ' A vote that was only pending as new is simply dropped, so no delete is issued for a row
      ' that was never stored.
      If _newVotes.Contains(vote) Then
        _newVotes.Remove(vote)
      Else
        _deletedVotes.Add(vote.VoteUID)
      End If
      ' Removing it from the changed set stops SaveChangedVotes from updating a row that is being
      ' deleted.
      _changedVotes.Remove(vote)
    End Sub

    Public Sub MarkAsChanged(vote As PollVote) Implements IMeetingPollVotesRepository.MarkAsChanged
      If vote Is Nothing OrElse _changedVotes.Contains(vote) Then Return

      _changedVotes.Add(vote)
    End Sub

    Public Function GetVote(id As Guid) As PollVote Implements IMeetingPollVotesRepository.GetVote
      ' Pending new and changed votes are checked before the database, so in-memory edits win over
      ' stored rows.
      Dim result = _newVotes.FirstOrDefault(Function(x) x.VoteUID = id)

      If result Is Nothing Then
        result = _changedVotes.FirstOrDefault(Function(x) x.VoteUID = id)
      End If

      ' A deleted id never reaches the database, so the result stays Nothing for it.
      If result Is Nothing AndAlso Not _deletedVotes.Contains(id) Then
        Using context = _contextFactory.Invoke()
          ' Each subquery filters on a different TeilnehmerTyp, so a stored row can come from at
          ' most one of them.
          result = (GetContactVotes(context).Union(GetEmploymentVotes(context)).Union(GetForeignVotes(context))).FirstOrDefault(Function(x) x.VoteUID = id)
        End Using
      End If

      Return result
    End Function

    Public Function GetOptionVotes(optionIds As IEnumerable(Of Guid)) As IEnumerable(Of PollVote) Implements IMeetingPollVotesRepository.GetOptionVotes
      Dim result As IEnumerable(Of PollVote)
      Using context = _contextFactory.Invoke()
        context.SetAsReadOnly()

        ' Stored copies of changed or deleted votes are skipped so the result neither repeats an
        ' edited vote nor brings back a deleted one.
        Dim ignoredVoteIds = _changedVotes.Select(Function(x) x.VoteUID).Union(_deletedVotes)

        ' ToList runs the query while the context is still open; this list becomes the returned
        ' result.
        Dim alteVotes =
          (From x In GetContactVotes(context).Union(GetEmploymentVotes(context)).Union(GetForeignVotes(context))
           Where Not ignoredVoteIds.Contains(x.VoteUID) AndAlso optionIds.Contains(x.OptionUID)).ToList()

        ' Example: a stored vote moved to option X is skipped above, and its in-memory copy
        ' appears here only if X is among optionIds.
        Dim neueVotes =
          From x In _changedVotes.Union(_newVotes)
          Where Not _deletedVotes.Contains(x.VoteUID) AndAlso optionIds.Contains(x.OptionUID)

        ' AddRange enumerates the in-memory query at this point, so the returned list is a
        ' snapshot.
        alteVotes.AddRange(neueVotes)

        result = alteVotes
      End Using

      Return result
    End Function

    Private Function GetContactVotes(context As HumanResources.Entities) As IQueryable(Of PollVote)
      Return From x In context.TerminabstimmungStimmenSet
        Join y In context.AnsprechpartnerSet On x.TeilnehmerUID Equals y.AnsprechpartnerUID
        Where x.TeilnehmerTyp = HumanResourcesEnums.TerminTeilnehmerarten.Ansprechpartner
        Select New PollVote With
          { .OptionUID = x.OptionUID,
            .ParticipantName = y.Rufname,
            .ParticipantType = HumanResourcesEnums.TerminTeilnehmerarten.Ansprechpartner,
            .ParticipantUID = x.TeilnehmerUID,
            .VoteUID = x.StimmeUID }
    End Function

    Private Function GetForeignVotes(context As HumanResources.Entities) As IQueryable(Of PollVote)
      Return From x In context.TerminabstimmungStimmenSet
        Join y In context.TerminFremdteilnehmerSet On x.TeilnehmerUID Equals y.FremdteilnehmerUID
        Where x.TeilnehmerTyp = HumanResourcesEnums.TerminTeilnehmerarten.Fremdteilnehmer
        Select New PollVote With
          { .OptionUID = x.OptionUID,
            .ParticipantName = y.Vorname & " " & y.Nachname,
            .ParticipantType = HumanResourcesEnums.TerminTeilnehmerarten.Fremdteilnehmer,
            .ParticipantUID = x.TeilnehmerUID,
            .VoteUID = x.StimmeUID }
    End Function

    Private Function GetEmploymentVotes(context As HumanResources.Entities) As IQueryable(Of PollVote)
      Return From x In context.TerminabstimmungStimmenSet
        Join e In context.ADR_BeschäftigungenSet On x.TeilnehmerUID Equals e.BeschäftigungUID
        Join y In context.ADRSet On e.MitarbeiterUID Equals y.MitarbeiterUID
        Where x.TeilnehmerTyp = HumanResourcesEnums.TerminTeilnehmerarten.Beschäftigung
        Select New PollVote With
          { .OptionUID = x.OptionUID,
            .ParticipantName = y.Rufname,
            .ParticipantType = HumanResourcesEnums.TerminTeilnehmerarten.Beschäftigung,
            .ParticipantUID = x.TeilnehmerUID,
            .VoteUID = x.StimmeUID }
    End Function

    Public Sub ClearChanges() Implements IMeetingPollVotesRepository.ClearChanges, IRepository.ClearChanges
      _changedVotes.Clear()
      _deletedVotes.Clear()
      _newVotes.Clear()
    End Sub

    Public Sub SaveChanges() Implements IMeetingPollVotesRepository.SaveChanges, IRepository.SaveChanges
      Using context = _contextFactory.Invoke()
        context.Database.Connection.Open()

        SaveChanges(context)

        context.SaveChanges()
        ' Pending sets are cleared only after context.SaveChanges returns; if it throws, they
        ' remain for another attempt.
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Used when several data components share one context; committing is left to the caller.
    ''' </summary>
    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
      SaveChanges(context.EntitiesContext)
    End Sub

    Public Sub SaveChanges(context As HumanResources.Entities)
      ' The count checks skip the database query that each step would otherwise run.
      If _changedVotes.Count > 0 Then SaveChangedVotes(context)
      If _deletedVotes.Count > 0 Then SaveDeletedVotes(context)
      If _newVotes.Count > 0 Then SaveNewVotes(context)
    End Sub

    Private Sub SaveChangedVotes(context As HumanResources.Entities)
      Dim changedVoteIds = _changedVotes.Select(Function(x) x.VoteUID)

      ' One query loads every stored row being edited; changed votes without a stored row fail
      ' TryGetValue and are skipped.
      Dim existingVotes =
        (From x In context.TerminabstimmungStimmenSet
         Where changedVoteIds.Contains(x.StimmeUID)).ToDictionary(Function(x) x.StimmeUID, Function(x) x)

      Dim ev As HumanResources.TerminabstimmungStimmen = Nothing
      For Each vote In _changedVotes
        If existingVotes.TryGetValue(vote.VoteUID, ev) Then
          ev.OptionUID = vote.OptionUID
          ev.StimmeUID = vote.VoteUID
          ev.TeilnehmerTyp = vote.ParticipantType
          ev.TeilnehmerUID = vote.ParticipantUID
        End If
      Next
    End Sub

    Private Sub SaveDeletedVotes(context As HumanResources.Entities)
      ' Rows are loaded before RemoveRange so the context tracks them as deleted; ids with no
      ' stored row are ignored.
      Dim deletedVotes = (From x In context.TerminabstimmungStimmenSet Where _deletedVotes.Contains(x.StimmeUID)).ToList()
      context.TerminabstimmungStimmenSet.RemoveRange(deletedVotes)
    End Sub

    Private Sub SaveNewVotes(context As HumanResources.Entities)
      ' Select is lazy; AddRange enumerates it and creates one entity per new vote.
      Dim addedVotes = _newVotes.Select(Function(x) New HumanResources.TerminabstimmungStimmen With {
                                                                                   .OptionUID = x.OptionUID,
                                                                                   .StimmeUID = x.VoteUID,
                                                                                   .TeilnehmerTyp = x.ParticipantType,
                                                                                   .TeilnehmerUID = x.ParticipantUID}
                                              )
      context.TerminabstimmungStimmenSet.AddRange(addedVotes)
    End Sub

  End Class

End Namespace
