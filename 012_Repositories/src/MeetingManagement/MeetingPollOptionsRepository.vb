' Keeps pending additions, edits and deletions of poll options in memory and writes them to the
' entity store in one batch. Reads merge stored rows with the pending sets, so callers see unsaved
' work: queued ids hide stored rows, and edited or new objects replace or extend them. Saving
' either opens its own context or, through the IDataComponent overload, stages the pending work on
' a caller's context without saving it. The pending sets last until ClearChanges, which the
' own-context save runs after the store accepts the batch.
Imports Lorvator.DataModels.HumanResources
Imports Models.MeetingManagement
Imports System.Data.Entity

Namespace MeetingManagement
    <RepositoryComponent>
    Public Class MeetingPollOptionsRepository
        Implements IMeetingPollOptionsRepository, IDataComponent
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Options edited since the last save; Delete takes an option out of this set.
        ''' </summary>
        Private _changedOptions As HashSet(Of PollOption) = New HashSet(Of PollOption)()
        ''' <summary>
        ''' Ids of stored options queued for removal; reads treat these ids as gone.
        ''' </summary>
        Private _deletedOptions As HashSet(Of Guid) = New HashSet(Of Guid)
        Private _newOptions As HashSet(Of PollOption) = New HashSet(Of PollOption)()

        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add([option] As PollOption) Implements IMeetingPollOptionsRepository.Add
            If [option] Is Nothing OrElse _newOptions.Contains([option]) Then Return
            _newOptions.Add([option])
        End Sub

        Public Sub Delete([option] As PollOption) Implements IMeetingPollOptionsRepository.Delete
            If [option] Is Nothing Then Return
            ' Deleting an unsaved option only drops it from the new set, so nothing reaches the
            ' store; any other option has its id queued.
            If _newOptions.Contains([option]) Then
                _newOptions.Remove([option])
            Else
                _deletedOptions.Add([option].OptionUID)
            End If
            ' Dropping the option from the edited set keeps the save from updating a row that is
            ' being removed.
            _changedOptions.Remove([option])
        End Sub

        Public Sub MarkAsChanged([option] As PollOption) Implements IMeetingPollOptionsRepository.MarkAsChanged
            If [option] Is Nothing OrElse _changedOptions.Contains([option]) Then Return
            _changedOptions.Add([option])
        End Sub

        Public Function GetOption(id As Guid) As PollOption Implements IMeetingPollOptionsRepository.GetOption
            ' A queued id yields Nothing even while its row still exists; pending edited objects,
            ' then new ones, win over stored rows.
            If _deletedOptions.Contains(id) Then Return Nothing
            Dim result As PollOption = _changedOptions.FirstOrDefault(Function(x) x.OptionUID = id)
            If result Is Nothing Then result = _newOptions.FirstOrDefault(Function(x) x.OptionUID = id)

            If result Is Nothing Then
                ' Each lookup that misses the pending sets uses a fresh context, disposed right
                ' after.
                Using context As Entities = _contextFactory.Invoke()
                    result = GetOptions(context).FirstOrDefault(Function(x) x.OptionUID = id)
                End Using
            End If

            Return result
        End Function

        Public Function GetPollOptions(pollIds As IEnumerable(Of Guid)) As IEnumerable(Of PollOption) Implements IMeetingPollOptionsRepository.GetPollOptions
            If pollIds Is Nothing Then Return Enumerable.Empty(Of PollOption)()

            Using context As Entities = _contextFactory.Invoke()
                ' Stored rows with these ids are skipped because an edited object replaces them or
                ' they are queued for removal. Example: stored A and B, A edited, B deleted: the
                ' query returns neither, and A's edited object is appended below.
                Dim readonlyChanged = _changedOptions.Select(Function(x) x.OptionUID).Union(_deletedOptions)

                context.SetAsReadOnly()

                ' ToList runs the query before the context is disposed.
                Dim options As List(Of PollOption) = GetOptions(context).Where(Function(x) Not readonlyChanged.Contains(x.OptionUID) AndAlso pollIds.Contains(x.PollUID)).ToList()
                Dim changed As IEnumerable(Of PollOption) = _newOptions.Union(_changedOptions).Where(Function(x) Not _deletedOptions.Contains(x.OptionUID) AndAlso pollIds.Contains(x.PollUID))
                options.AddRange(changed)

                Return options
            End Using
        End Function

        Private Function GetOptions(context As Entities) As IQueryable(Of PollOption)
            ' Returning the projection as IQueryable lets callers add filters before the query
            ' runs.
            Return context.TerminabstimmungOptionenSet.Select(Function(x) New PollOption() With {
                .Color = x.Farbe, .Info = x.Info, .Name = x.Bezeichnung, .OptionUID = x.OptionUID, .PollUID = x.AbstimmungUID, .SortId = x.SortId
            })
        End Function

        Public Sub ClearChanges() Implements IMeetingPollOptionsRepository.ClearChanges, Models.IRepository.ClearChanges
            _changedOptions.Clear()
            _deletedOptions.Clear()
            _newOptions.Clear()
        End Sub

        Public Sub SaveChanges() Implements IMeetingPollOptionsRepository.SaveChanges, Models.IRepository.SaveChanges
            Using context As Entities = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps it open for the loads in
                ' SaveChanges(context) and the final save.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Clearing only after context.SaveChanges returns means a failed save leaves the
                ' pending work for another attempt.
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            ' The caller's context is neither saved here nor are the pending sets cleared.
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Updates, removals and inserts are only staged on the context; nothing is written
            ' until that context saves.
            If _changedOptions.Count > 0 Then
                SaveChangedOptions(context)
            End If
            If _deletedOptions.Count > 0 Then
                SaveDeletedOptions(context)
            End If
            If _newOptions.Count > 0 Then
                SaveNewOptions(context)
            End If
        End Sub

        Private Sub SaveChangedOptions(context As Entities)
            Dim changed = _changedOptions.Select(Function(x) x.OptionUID)
            ' Loads the entities for edited ids; an id with no stored row finds nothing in
            ' TryGetValue and is skipped.
            Dim options As Dictionary(Of Guid, TerminabstimmungOptionen) = context.TerminabstimmungOptionenSet.Where(Function(x) changed.Contains(x.OptionUID)).ToDictionary(Function(x) x.OptionUID, Function(x) x)
            Dim [option] As TerminabstimmungOptionen = Nothing

            For Each changed2 As PollOption In _changedOptions
                If options.TryGetValue(changed2.OptionUID, [option]) Then
                    [option].AbstimmungUID = changed2.PollUID
                    [option].Bezeichnung = changed2.Name
                    [option].Farbe = changed2.Color
                    [option].Info = changed2.Info
                    [option].OptionUID = changed2.OptionUID
                    [option].SortId = changed2.SortId
                End If
            Next
        End Sub

        Private Sub SaveDeletedOptions(context As Entities)
            ' Matching rows are loaded first so RemoveRange receives entities the context tracks.
            context.TerminabstimmungOptionenSet.RemoveRange(context.TerminabstimmungOptionenSet.Where(Function(x) _deletedOptions.Contains(x.OptionUID)).ToList())
        End Sub

        Private Sub SaveNewOptions(context As Entities)
            Dim newdbOptions = _newOptions.Select(Function(x) New TerminabstimmungOptionen With {.AbstimmungUID = x.PollUID, .Bezeichnung = x.Name, .Farbe = x.Color, .Info = x.Info, .OptionUID = x.OptionUID, .SortId = x.SortId})

            context.TerminabstimmungOptionenSet.AddRange(newdbOptions)
        End Sub
    End Class
End Namespace
