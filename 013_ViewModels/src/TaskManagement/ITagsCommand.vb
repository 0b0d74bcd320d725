' Edits tags with a Boolean result and fetches all tags except the excluded ids.
Imports Models.TagsManagement

Namespace TaskManagement
    Public Interface ITagsCommand
        Function EditTags() As Boolean
        Function GetTags(exclude As IEnumerable(Of Guid)) As IEnumerable(Of TagData)
    End Interface
End Namespace
