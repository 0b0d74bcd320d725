Namespace Events
    ''' <summary>
    ''' The data components of an event's task editor, documents, tree lists, notes and posts.
    ''' </summary>
    Public Interface IEventsDataComponentSystem
        Inherits TaskManagement.IFlatTaskDataComponentSystem, Documents.IAttachmentsDataComponent, TreeLists.ITreeListDataComponent, Notes.INotesDataComponent, Posts.IPostsDataComponent
    End Interface
End Namespace
