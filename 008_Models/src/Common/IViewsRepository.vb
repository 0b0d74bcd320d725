' Views are read by id or by a ViewFilter; writes go through Add, Delete and MarkAsChanged.
Imports Models.Common
Namespace Common
    Public Interface IViewsRepository
        Sub Add(view As View)
        Sub Delete(view As View)
        Sub MarkAsChanged(view As View)
        Sub ClearChanges()
        Sub SaveChanges()
        Function GetView(id As Guid) As View
        Function GetViews(filter As ViewFilter) As IEnumerable(Of View)
    End Interface
End Namespace
