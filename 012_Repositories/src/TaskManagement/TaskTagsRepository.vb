Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.TaskManagement.Tags

Namespace TaskManagement

    ''' <summary>
    ''' Implements <see cref="ITagsRepository"/> over the Tags and TaskTags tables: the tags and
    ''' their assignment to tasks. Changes stay in memory until SaveChanges; pending tags and
    ''' assignments win over the stored rows in every read.
    ''' </summary>
    <RepositoryComponent>
    Public Class TaskTagsRepository
        Implements ITagsRepository, IDataComponent

        Private _contextFactory As Func(Of Entities)
        Private _changedTags As New HashSet(Of Tag)
        Private _deletedTags As New HashSet(Of Guid)
        Private _newTags As New HashSet(Of Tag)
        Private _newAssignments As New HashSet(Of (TagId As Guid, TaskId As Guid))
        Private _deletedAssignments As New HashSet(Of (TagId As Guid, TaskId As Guid))

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(tag As Tag) Implements ITagsRepository.Add
            If tag Is Nothing Then Return
            _newTags.Add(tag)
        End Sub

        Public Sub MarkAsChanged(tag As Tag) Implements ITagsRepository.MarkAsChanged
            ' A new tag is written with its current values by the insert.
            If tag Is Nothing OrElse _newTags.Contains(tag) Then Return
            _changedTags.Add(tag)
        End Sub

        ''' <summary>
        ''' An unsaved tag is only dropped; a stored one is deleted with its task assignments.
        ''' </summary>
        Public Sub Delete(tag As Tag) Implements ITagsRepository.Delete
            If tag Is Nothing Then Return
            If Not _newTags.Remove(tag) Then _deletedTags.Add(tag.Id)
            _changedTags.Remove(tag)
            _newAssignments.RemoveWhere(Function(a) a.TagId = tag.Id)
        End Sub

        Public Sub AddTaskTag(tag As Tag, taskId As Guid) Implements ITagsRepository.AddTaskTag
            If tag Is Nothing Then Return
            If Not _deletedAssignments.Remove((tag.Id, taskId)) Then _newAssignments.Add((tag.Id, taskId))
        End Sub

        Public Sub DeleteTaskTag(tag As Tag, taskId As Guid) Implements ITagsRepository.DeleteTaskTag
            If tag Is Nothing Then Return
            If Not _newAssignments.Remove((tag.Id, taskId)) Then _deletedAssignments.Add((tag.Id, taskId))
        End Sub

        ''' <summary>
        ''' The tags in SortId order, cancelled ones only when getDeleted is set, without the
        ''' excluded ids.
        ''' </summary>
        Public Function GetTags(getDeleted As Boolean, exclude As IEnumerable(Of Guid)) As IList(Of Tag) Implements ITagsRepository.GetTags
            Dim excluded = If(exclude, {}).ToList()
            Return GetTags(Function(x) (getDeleted OrElse Not x.Storno) AndAlso Not excluded.Contains(x.TagUID),
                           Function(x) (getDeleted OrElse Not x.IsDeleted) AndAlso Not excluded.Contains(x.Id))
        End Function

        Public Function GetTags(tagIds As IEnumerable(Of Guid)) As IList(Of Tag) Implements ITagsRepository.GetTags
            Dim ids = If(tagIds, {}).ToList()
            Return GetTags(Function(x) ids.Contains(x.TagUID), Function(x) ids.Contains(x.Id))
        End Function

        Public Function GetTaskTags(taskId As Guid) As IList(Of Tag) Implements ITagsRepository.GetTaskTags
            Dim tagIds As List(Of Guid)
            Using context = _contextFactory.Invoke()
                tagIds = context.TaskTagsSet.Where(Function(x) x.TaskUID = taskId).Select(Function(x) x.TagUID).ToList()
            End Using
            tagIds.RemoveAll(Function(id) _deletedAssignments.Contains((id, taskId)))
            tagIds.AddRange(From a In _newAssignments Where a.TaskId = taskId Select a.TagId)
            Return GetTags(tagIds)
        End Function

        ''' <summary>
        ''' The stored tags that match, without those with pending changes or deletions, joined
        ''' with the pending tags that match.
        ''' </summary>
        Private Function GetTags(stored As Linq.Expressions.Expression(Of Func(Of Tags, Boolean)), pending As Func(Of Tag, Boolean)) As IList(Of Tag)
            Dim hidden = _changedTags.Select(Function(x) x.Id).Union(_deletedTags).ToList()
            Dim result As List(Of Tag)
            Using context = _contextFactory.Invoke()
                result = context.TagsSet.Where(stored).Where(Function(x) Not hidden.Contains(x.TagUID)).
                    Select(Function(x) New Tag With {.Id = x.TagUID, .ParentId = x.ParentTagUID, .RootId = x.StammTagUID, .Titel = x.Titel,
                                                     .Shortname = x.Bezeichnung, .SortId = x.SortId, .Color = x.Farbe, .IsDeleted = x.Storno}).ToList()
            End Using
            result.AddRange(_newTags.Union(_changedTags).Where(Function(x) Not _deletedTags.Contains(x.Id) AndAlso pending(x)))
            Return result.OrderBy(Function(x) x.SortId).ToList()
        End Function

        Public Sub ClearChanges() Implements ITagsRepository.ClearChanges, IRepository.ClearChanges
            _changedTags.Clear()
            _deletedTags.Clear()
            _newTags.Clear()
            _newAssignments.Clear()
            _deletedAssignments.Clear()
        End Sub

        Public Sub SaveChanges() Implements ITagsRepository.SaveChanges, IRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                SaveChanges(context)
                context.SaveChanges()
                ' Kept when the save throws, so it can be tried again.
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        ''' <summary>
        ''' Stages the pending changes on the context without saving it, so several components can
        ''' save together.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            Dim changedIds = _changedTags.Select(Function(x) x.Id).ToList()
            Dim stored = context.TagsSet.Where(Function(x) changedIds.Contains(x.TagUID)).ToDictionary(Function(x) x.TagUID)
            Dim row As Tags = Nothing
            For Each tag In _changedTags
                ' A tag whose row is gone is skipped.
                If stored.TryGetValue(tag.Id, row) Then CopyTo(tag, row)
            Next
            context.TagsSet.AddRange(_newTags.Select(Function(x) CopyTo(x, New Tags With {.TagUID = x.Id})))

            Dim deleted = _deletedTags.ToList()
            context.TaskTagsSet.RemoveRange(context.TaskTagsSet.Where(Function(x) deleted.Contains(x.TagUID)).ToList())
            context.TagsSet.RemoveRange(context.TagsSet.Where(Function(x) deleted.Contains(x.TagUID)).ToList())

            For Each pair In _deletedAssignments
                Dim tagId = pair.TagId, taskId = pair.TaskId
                context.TaskTagsSet.RemoveRange(context.TaskTagsSet.Where(Function(x) x.TagUID = tagId AndAlso x.TaskUID = taskId).ToList())
            Next
            For Each pair In _newAssignments
                Dim tagId = pair.TagId, taskId = pair.TaskId
                ' A task keeps one assignment of a tag.
                If Not context.TaskTagsSet.Any(Function(x) x.TagUID = tagId AndAlso x.TaskUID = taskId) Then
                    context.TaskTagsSet.Add(New TaskTags With {.ZuordnungUID = Guid.NewGuid(), .TagUID = tagId, .TaskUID = taskId})
                End If
            Next
        End Sub

        Private Shared Function CopyTo(tag As Tag, row As Tags) As Tags
            row.ParentTagUID = tag.ParentId
            row.StammTagUID = tag.RootId
            row.Titel = tag.Titel
            row.Bezeichnung = tag.Shortname
            row.SortId = tag.SortId
            row.Farbe = tag.Color
            row.Storno = tag.IsDeleted
            Return row
        End Function

    End Class

End Namespace
