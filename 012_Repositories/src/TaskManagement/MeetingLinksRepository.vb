' Buffers additions and removals of task-to-meeting links in memory and applies them to an entity
' context only when saved. Reads combine stored links, joined with their meetings and minus
' pending removals, with pending additions filled in with meeting title and start. SaveChanges
' stages removals, then additions, on the given context without clearing the pending sets; only
' ClearChanges empties them.
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement

Namespace TaskManagement

<RepositoryComponent>
Public Class MeetingLinksRepository

    Implements ITaskMeetingsRepository, IDataComponent

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Ids of stored links queued for removal, matched against ZuordnungUID when saving and
    ''' TaskMeetingUID when reading.
    ''' </summary>
    Private _deletedLinks As New HashSet(Of Guid)
    ''' <summary>
    ''' Unsaved links; Add's duplicate check and Delete's lookup rely on how this set compares
    ''' MeetingLink instances.
    ''' </summary>
    Private _newLinks As New HashSet(Of MeetingLink)

    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory

    End Sub

#Region "Implementation of  ITaskMeetingsRepository"

    Public Sub Add(link As Models.TaskManagement.MeetingLink) Implements ITaskMeetingsRepository.Add

        If link Is Nothing Then Exit Sub
        If _newLinks.Contains(link) Then Exit Sub

        _newLinks.Add(link)

    End Sub

    Public Sub Delete(link As Models.TaskManagement.MeetingLink) Implements ITaskMeetingsRepository.Delete

        If link Is Nothing Then Exit Sub

        ' Removing an unsaved link just cancels its addition, so nothing is removed from the store
        ' for it.
        If _newLinks.Contains(link) Then
            _newLinks.Remove(link)
            Exit Sub
        End If

        _deletedLinks.Add(link.TaskMeetingUID)

    End Sub

    Public Function GetMeetings(taskUID As Guid) As IEnumerable(Of Models.TaskManagement.MeetingLink) _
    Implements ITaskMeetingsRepository.GetMeetings

        Using context = _contextFactory.Invoke()

            ' Stored links queued for removal are dropped here, and pending links are appended
            ' afterwards, so a link added and then deleted never appears.
            Dim result = GetLinks(context).Where(Function(x) Not _deletedLinks.Contains(x.TaskMeetingUID) AndAlso x.TaskUID = taskUID).ToList()

            Dim local = _newLinks.Where(Function(x) x.TaskUID = taskUID)

            ' Pending links are filled in on the same instances held in _newLinks, so callers see
            ' them changed.
            SetLocalMeetingData(context, local)

            result.AddRange(local)

            Return result

        End Using

    End Function

    Private Sub SetLocalMeetingData(context As Entities, local As IEnumerable(Of Models.TaskManagement.MeetingLink))

        ' The meeting ids are queried once for the whole batch rather than once per link.
        Dim meetingUIDs = local.Select(Function(s) s.MeetingUID).Distinct()
        Dim meetings = context.TermineSet.Where(Function(s) meetingUIDs.Contains(s.TerminUID)) _
                                  .ToDictionary(Function(s) s.TerminUID, Function(s) s)

        Dim termin As Termine = Nothing

        For Each link In local
            ' A link whose meeting is not found keeps whatever name and day it already had.
            If meetings.TryGetValue(link.MeetingUID, termin) Then
                link.MeetingDay = termin.Von
                link.MeetingName = termin.Titel
            End If

        Next

    End Sub

    Private Function GetLinks(context As Entities) As IQueryable(Of Models.TaskManagement.MeetingLink)

        ' An inner join, so stored links whose meeting row is missing are not returned.
        Return context.TerminTasksSet _
                      .Join(Of Termine, Guid, MeetingLink)(context.TermineSet,
                                                           Function(x) x.TerminUID,
                                                           Function(y) y.TerminUID,
                                                           Function(x, y) New MeetingLink() With {
                                                            .TaskMeetingUID = x.ZuordnungUID,
                                                            .TaskUID = x.TaskUID,
                                                            .MeetingUID = x.TerminUID,
                                                            .MeetingName = y.Titel,
                                                            .MeetingDay = y.Von
                                                            })


    End Function

#End Region

#Region "Implementation of IDataComponent"

    Public Sub ClearChanges() Implements IDataComponent.ClearChanges

        _deletedLinks.Clear()
        _newLinks.Clear()

    End Sub

    ''' <summary>
    ''' This overload does nothing; changes are written only through the overloads that receive a
    ''' context.
    ''' </summary>
    Public Sub SaveChanges() Implements IDataComponent.SaveChanges
    End Sub

    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

        SaveChanges(context.EntitiesContext)

    End Sub

#End Region

    Public Sub SaveChanges(context As Entities)

        ' Removals are staged before additions on the same context.
        If _deletedLinks.Count > 0 Then
            SaveDeletedLinks(context)
        End If

        If _newLinks.Count > 0 Then
            SaveNewLinks(context)
        End If

    End Sub

    Private Sub SaveDeletedLinks(context As Entities)

        Dim items = context.TerminTasksSet.Where(Function(x) _deletedLinks.Contains(x.ZuordnungUID)).ToList()

        context.TerminTasksSet.RemoveRange(items)

    End Sub

    Private Sub SaveNewLinks(context As Entities)

        ' The Select is deferred and runs when AddRange enumerates it; TaskMeetingUID becomes the
        ' stored ZuordnungUID, so it must be set before saving.
        Dim items = _newLinks.Select(Function(x) New TerminTasks() With {
                                     .TaskUID = x.TaskUID,
                                     .TerminUID = x.MeetingUID,
                                     .ZuordnungUID = x.TaskMeetingUID})

        context.TerminTasksSet.AddRange(items)

    End Sub

End Class

End Namespace
