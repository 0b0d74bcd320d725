''' <summary>
''' Events reporting that a list's content or focused item changed, tagged by list identifier.
''' </summary>
Public Interface INotifyList
    Event ListContentChanged(sender As Object, ListIdentifier As String)
    Event FocusItemChanged(sender As Object, ListIdentifier As String, item As Object)
End Interface
