' Keeps availability wishes for employments and buffers edits in memory until they are written to
' a database context. Reads always open a fresh context from the factory and load stored rows.
' Those rows are then merged with the buffers: stored rows whose ids are deleted or changed are
' dropped, and buffered changed and new wishes that pass the same filter are appended. Stored rows
' also get their contract month hours and matching absence filled in. SaveChanges only stages the
' buffered edits on a context the caller passes in. The buffers stay filled until ClearChanges is
' called.
Imports System.Linq.Expressions
Imports Repositories.Absences
Imports Utils.Extensions
Imports Models.Wishes
Imports Lorvator.DataModels.HumanResources

Namespace Wishes
  Partial Public Class AvailabilitiesRepository
    Implements IAvailabilitiesRepository

    ''' <summary>
    ''' Invoked once per read, and each context it returns is disposed when that read ends.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Wishes already stored that were edited in memory; their values replace the stored row in
    ''' every read.
    ''' </summary>
    Private ReadOnly _changedWishes As New HashSet(Of Availability)
    ''' <summary>
    ''' Only ids are kept for deletions, because reads and the delete step match on id alone.
    ''' </summary>
    Private ReadOnly _deletedWishes As New HashSet(Of Guid)
    ''' <summary>
    ''' Wishes not yet stored; SaveNewWishes inserts them with their current values.
    ''' </summary>
    Private ReadOnly _newWishes As New HashSet(Of Availability)

    Public Sub New(contextFactory As Func(Of Entities))
      ' Rejects a missing factory at construction, so reads never have to check it.
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      Me._contextFactory = contextFactory
    End Sub

    Public Sub Add(wish As Availability) Implements IAvailabilitiesRepository.Add
      ' Nothing is ignored rather than rejected, as in Delete and MarkAsChanged.
      If wish Is Nothing Then Return
      _newWishes.Add(wish)
    End Sub

    ''' <summary>
    ''' Deleting an unsaved new wish just forgets it, so nothing is written; a stored wish is
    ''' recorded by id instead.
    ''' </summary>
    Public Sub Delete(wish As Availability) Implements IAvailabilitiesRepository.Delete
      If wish Is Nothing Then Return
      If _deletedWishes.Contains(wish.Id) Then Return

      If _newWishes.Contains(wish) Then
        _newWishes.Remove(wish)
      Else
        _deletedWishes.Add(wish.Id)
      End If
      ' Drops pending edits, so a deleted wish is not also updated on save.
      _changedWishes.Remove(wish)
    End Sub

    Public Sub MarkAsChanged(wish As Availability) Implements IAvailabilitiesRepository.MarkAsChanged
      If wish Is Nothing Then Return
      ' A new wish is inserted with its current values anyway, so it needs no update entry.
      If _newWishes.Contains(wish) Then Return
      _changedWishes.Add(wish)
    End Sub

    Public Function GetAvailability(employmentId As Guid, day As Date) As Availability Implements IAvailabilitiesRepository.GetAvailability
      ' Drops the time so a date with a time part still matches wishes stored for that day.
      day = day.Date

      Dim inDay As Func(Of Availability, Boolean) =
          Function(x)
            Return (x.EmploymentId = employmentId) AndAlso (x.Day = day)
          End Function

      ' Buffered wishes are checked first (changed, then new), so an in-memory edit wins over the
      ' stored row.
      Dim availability = _changedWishes.FirstOrDefault(inDay)
      If availability Is Nothing Then availability = _newWishes.FirstOrDefault(inDay)
      ' The deleted-id filter runs in memory on the loaded list, after the database query.
      If availability Is Nothing Then availability = (From x In GetAvailabilities(Function(x As ADR_Verfügbarkeiten) _
                                                                                        (x.BeschäftigungUID = employmentId) AndAlso
                                                                                        (x.Datum = day)
                                                     ) Where Not _deletedWishes.Contains(x.Id)).FirstOrDefault

      Return availability
    End Function

    Public Function GetAvailabilities(employmentIds As IEnumerable(Of Guid),
                                      intervalStart As Date, intervalEnd As Date) As IList(Of Availability) _
                                      Implements IAvailabilitiesRepository.GetAvailabilities
      ' A missing or empty id list returns an empty array without touching the database.
      If (employmentIds Is Nothing) OrElse (employmentIds.Count = 0) Then Return {}
      ' Both interval ends are inclusive.
      Dim availabilities = GetAvailabilities(Function(x) (employmentIds.Contains(x.BeschäftigungUID)) AndAlso
                                                        (x.Datum >= intervalStart) AndAlso
                                                        (x.Datum <= intervalEnd))

      ' A stored row whose id is changed is removed here, and its buffered version is added back
      ' below only if still in range. Example: wish A stored on day 3 but changed to day 10,
      ' queried for days 1 to 5, is removed here and fails inRange, so it does not appear.
      If (_changedWishes.Count > 0) OrElse (_deletedWishes.Count > 0) Then
        availabilities.RemoveAll(Function(x) _deletedWishes.Contains(x.Id) OrElse
                                             _changedWishes.Any(Function(y) x.Id = y.Id))
      End If

      ' Buffered wishes get the same employment and interval filter the database query used.
      If (_changedWishes.Count > 0) OrElse (_newWishes.Count > 0) Then
        Dim inRange As Func(Of Availability, Boolean) =
            Function(x)
              Return (employmentIds.Contains(x.EmploymentId)) AndAlso
                     (x.Day >= intervalStart) AndAlso (x.Day <= intervalEnd)
            End Function
        availabilities.AddRange(_changedWishes.Where(inRange))
        availabilities.AddRange(_newWishes.Where(inRange))
      End If

      Return availabilities
    End Function

    Public Function GetEventAvailabilities(eventId As Guid) As IList(Of Availability) _
        Implements IAvailabilitiesRepository.GetEventAvailabilities
      Dim availabilities = GetAvailabilities(Function(x) (x.EventUID IsNot Nothing) AndAlso
                                                         (x.EventUID.Value = eventId))

      If (_changedWishes.Count > 0) OrElse (_deletedWishes.Count > 0) Then
        ' Changed and deleted ids are merged into one set so each stored row is checked with a
        ' single lookup.
        Dim ids As New HashSet(Of Guid)(_changedWishes.Select(Function(x) x.Id).Union(_deletedWishes))
        availabilities.RemoveAll(Function(x) ids.Contains(x.Id))
      End If

      ' Buffered wishes are matched on their own EventId, so a wish moved to another event drops
      ' out here.
      Dim isEventAvailability As Func(Of Availability, Boolean) =
          Function(x) (x.EventId.HasValue) AndAlso
                      (x.EventId.Value = eventId)
      availabilities.AddRange(_changedWishes.Where(isEventAvailability))
      availabilities.AddRange(_newWishes.Where(isEventAvailability))

      Return availabilities
    End Function

    Public Function GetEventAvailabilities(eventId As Guid, day As Date) As IList(Of Availability) _
        Implements IAvailabilitiesRepository.GetEventAvailabilities
      ' Unlike GetAvailability, the day is compared as given, without dropping its time part.
      Dim availabilities = GetAvailabilities(Function(x As ADR_Verfügbarkeiten) (x.EventUID IsNot Nothing) AndAlso
                                                                                (x.EventUID.Value = eventId) AndAlso
                                                                                (x.Datum = day))

      If (_changedWishes.Count > 0) OrElse (_deletedWishes.Count > 0) Then
        Dim ids As New HashSet(Of Guid)(_changedWishes.Select(Function(x) x.Id).Union(_deletedWishes))
        availabilities.RemoveAll(Function(x) ids.Contains(x.Id))
      End If

      Dim isEventAvailability As Func(Of Availability, Boolean) =
          Function(x) (x.EventId.HasValue) AndAlso
                      (x.EventId.Value = eventId) AndAlso (x.Day = day)
      availabilities.AddRange(_changedWishes.Where(isEventAvailability))
      availabilities.AddRange(_newWishes.Where(isEventAvailability))

      Return availabilities
    End Function

    Private Function GetAvailabilities(query As Expression(Of Func(Of ADR_Verfügbarkeiten, Boolean))) As List(Of Availability)
      ' The context lives only for this read; the loaded wishes are plain objects that outlive it.
      Using context = _contextFactory.Invoke()
        context.SetAsReadOnly()
        ' The connection is opened once here, so the main query and the contract and absence
        ' queries in SetInformation share it until the context is disposed.
        context.Database.Connection.Open()

        Return GetAvailabilities(context, query)
      End Using
    End Function

    ''' <summary>
    ''' The stored availabilities that match, with their employee and wish type, their contract
    ''' hours and absences.
    ''' </summary>
    Private Shared Function GetAvailabilities(context As Entities, query As Expression(Of Func(Of ADR_Verfügbarkeiten, Boolean))) As List(Of Availability)
      ' The projection runs in the database, pulling employee and wish-type values through the
      ' related rows in the same query.
      Dim availabilities = context.ADR_VerfügbarkeitenSet.Where(query).Select(Function(x) New Availability With {
          .Id = x.VerfügbarkeitUID, .EventId = x.EventUID, .Day = x.Datum, .From = x.Von, .Until = x.Bis, .Note = x.Notiz,
          .CreatedAt = x.ErstelltAm, .CreatedBy = x.ErstellerUID, .CreatedWith = x.ErstelltProgrammId, .SubmittedAt = x.AbgegebenAm,
          .EmploymentId = x.BeschäftigungUID, .EmployeeColor = x.ADR_Beschäftigungen.Farbe,
          .EmployeeNickname = x.ADR_Beschäftigungen.ADR.Rufname, .EmployeeShortname = x.ADR_Beschäftigungen.ADR.Kürzel,
          .WishtypeId = x.WunschbuchtypUID, .WishtypeColor = x.FST_Wunschbuchtypen.Farbe, .WishtypeInternal = x.FST_Wunschbuchtypen.Wunschart,
          .WishtypeShortname = x.FST_Wunschbuchtypen.Kürzel, .WishtypeSort = x.FST_Wunschbuchtypen.SortId}).ToList()
      SetInformation(context, availabilities)
      Return availabilities
    End Function

    Private Shared Sub SetInformation(context As Entities, wishes As IEnumerable(Of Availability))
      ' With no wishes, the contract and absence queries are skipped.
      If wishes.Count = 0 Then Return

      ' Distinct employment ids and days keep the follow-up queries to one lookup list each.
      Dim employmentIds As New HashSet(Of Guid)
      Dim days As New HashSet(Of Date)
      For Each wish In wishes
        employmentIds.Add(wish.EmploymentId)
        days.Add(wish.Day)
      Next

      SetContractInfo(context, employmentIds, wishes)
      SetAbsences(context, employmentIds, days, wishes)
    End Sub

    Private Shared Sub SetContractInfo(context As Entities, employmentIds As IEnumerable(Of Guid),
                                       wishes As IEnumerable(Of Availability))
      ' ToDictionary throws if one employment has more than one contract row.
      Dim contracts =
          (From contract In context.ADR_BeschäftigungsvertragsdatenSet
           Where (employmentIds.Contains(contract.BeschäftigungUID))
           Select contract.BeschäftigungUID, contract.Monatsstunden) _
          .ToDictionary(Function(x) x.BeschäftigungUID,
                        Function(x) x)

      For Each wish In wishes
        ' An employment with no contract row makes this lookup throw KeyNotFoundException.
        wish.EmploymentMonthHoursContract = contracts(wish.EmploymentId).Monatsstunden
      Next
    End Sub

    Private Shared Sub SetAbsences(context As Entities, employmentIds As IEnumerable(Of Guid),
                                   days As IEnumerable(Of Date), wishes As IEnumerable(Of Availability))
      ' Absences are loaded for all wished employments and days together, then matched to each
      ' wish in memory.
      Dim absences =
          (From abs In context.ADR_FehlzeitenSet
           Join re In context.FST_FehlgründeSet
           On abs.FehlgrundUID Equals re.FehlgrundUID
           Where (employmentIds.Contains(abs.BeschäftigungUID)) AndAlso
                 (days.Contains(abs.StartDatum))
           Select abs.FehlzeitUID, abs.BeschäftigungUID,
                  abs.StartDatum, re.Farbe, re.Kürzel) _
          .ToList

      For Each wish In wishes
        ' Only an absence that starts on the wish's day is matched, and the first one found is
        ' used.
        Dim absence = absences.FirstOrDefault(Function(x) (x.BeschäftigungUID = wish.EmploymentId) AndAlso
                                                          (x.StartDatum = wish.Day))
        If absence IsNot Nothing Then
          wish.AbsenceId = absence.FehlzeitUID
          wish.AbsenceReasonColor = absence.Farbe
          wish.AbsenceReasonShortname = absence.Kürzel
        End If
      Next
    End Sub

    Public Sub ClearChanges() Implements IAvailabilitiesRepository.ClearChanges
      ' Discards every buffered edit without writing anything.
      _changedWishes.Clear()
      _deletedWishes.Clear()
      _newWishes.Clear()
    End Sub

    ''' <summary>
    ''' Only stages updates, deletes and inserts on the given context; the caller must save that
    ''' context and then call ClearChanges, or the buffers keep being merged into reads.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedWishes.Count > 0 Then SaveChangedWishes(context)
      If _deletedWishes.Count > 0 Then SaveDeletedWishes(context)
      If _newWishes.Count > 0 Then SaveNewWishes(context)
    End Sub

    Private Sub SaveChangedWishes(context As Entities)
      ' Projects the in-memory set to ids so the query can filter stored rows by them.
      Dim changedWishesIds As IEnumerable(Of Guid) = From x In _changedWishes Select x.Id
      Dim wishes As Dictionary(Of Guid, ADR_Verfügbarkeiten) =
          (From x In context.ADR_VerfügbarkeitenSet
           Where changedWishesIds.Contains(x.VerfügbarkeitUID)).ToDictionary(Function(x) x.VerfügbarkeitUID,
                                                                             Function(x) x)

      Dim availability As ADR_Verfügbarkeiten = Nothing
      For Each wish In _changedWishes
        ' A changed wish with no stored row is skipped; the day, employment and creator fields are
        ' never updated.
        If wishes.TryGetValue(wish.Id, availability) Then
          availability.AbgegebenAm = wish.SubmittedAt
          availability.Bis = wish.Until
          availability.EventUID = wish.EventId
          availability.Notiz = wish.Note
          availability.Von = wish.From
          availability.WunschbuchtypUID = wish.WishtypeId
        End If
      Next
    End Sub

    Private Sub SaveDeletedWishes(context As Entities)
      ' Rows are loaded first, because RemoveRange needs the entities themselves.
      Dim wishes = context.ADR_VerfügbarkeitenSet.Where(Function(x) _deletedWishes.Contains(x.VerfügbarkeitUID)).ToList
      context.ADR_VerfügbarkeitenSet.RemoveRange(wishes)
    End Sub

    Private Sub SaveNewWishes(context As Entities)
      ' Each new row keeps the wish's own Id, so later reads and deletes find it under the same
      ' key.
      Dim wishes = From wish In _newWishes
                   Select New ADR_Verfügbarkeiten With {.AbgegebenAm = wish.SubmittedAt, .Bis = wish.Until,
        .BeschäftigungUID = wish.EmploymentId,
        .Datum = wish.Day,
        .ErstellerUID = wish.CreatedBy, .ErstelltAm = wish.CreatedAt, .ErstelltProgrammId = wish.CreatedWith,
        .EventUID = wish.EventId, .Notiz = wish.Note, .VerfügbarkeitUID = wish.Id, .Von = wish.From,
        .WunschbuchtypUID = wish.WishtypeId}
      context.ADR_VerfügbarkeitenSet.AddRange(wishes)
    End Sub
  End Class
End Namespace
