Imports ViewModels
Imports Xunit

Public Class CollectionsTests

    ''' <summary>
    ''' A fake list source that raises both INotifyList events on demand, each time with a chosen
    ''' list identifier.
    ''' </summary>
    Private Class Source
        Implements INotifyList
        Public Event ListContentChanged(sender As Object, ListIdentifier As String) Implements INotifyList.ListContentChanged
        Public Event FocusItemChanged(sender As Object, ListIdentifier As String, item As Object) Implements INotifyList.FocusItemChanged
        Public Sub Notify(identifier As String)
            RaiseEvent ListContentChanged(Me, identifier)
        End Sub
        Public Sub Focus(identifier As String, item As Object)
            RaiseEvent FocusItemChanged(Me, identifier, item)
        End Sub
    End Class

    <Fact>
    Public Sub ItemObservableCollection_ReactsOnlyToItsOwnIdentifierUntilDisposed()
        Dim source As New Source()
        ' The collection listens to the source only for events carrying the identifier "Tasks".
        Dim list As New ItemObservableCollection(Of String)({"a"}, source, "Tasks")
        Dim resets = 0
        Dim focused As Object = Nothing
        AddHandler list.CollectionChanged, Sub(s, e) resets += 1
        AddHandler list.FocusItemChanged, Sub(s, item) focused = item
        ' Events for another identifier must leave the collection untouched: no reset and no
        ' focus.
        source.Notify("Notes")
        source.Focus("Notes", "x")
        Assert.Equal(0, resets)
        Assert.Null(focused)
        ' A content change for "Tasks" raises exactly one CollectionChanged, and the focus event
        ' is passed on with its item.
        source.Notify("Tasks")
        source.Focus("Tasks", "a")
        Assert.Equal(1, resets)
        Assert.Equal("a", focused)
        ' Dispose detaches the collection from the source, so the later notification no longer
        ' raises CollectionChanged.
        list.Dispose()
        source.Notify("Tasks")
        Assert.Equal(1, resets)
    End Sub

    <Fact>
    Public Sub SelectableCollection_TracksTheTickedItems()
        ' The predicate ticks items at construction: only "Ben" starts selected.
        Dim list As New SelectableCollection(Of String)({"Anna", "Ben", "Cem"}, Function(s) s = "Ben")
        Dim changed As New List(Of String)
        ' The handler receives the wrapper, whose SelectableObject is the underlying string.
        AddHandler list.IsSelectedChanged, Sub(item) changed.Add(item.SelectableObject)
        Assert.Equal({"Ben"}, list.GetSelectedItems())
        ' Index 2 is "Cem". Ticking it raises IsSelectedChanged once for that item.
        list(2).IsSelected = True
        Assert.Equal({"Cem"}, changed)
        Assert.Equal({"Ben", "Cem"}, list.GetSelectedItems())
        ' The named property of each ticked item, joined by commas: Ben and Cem both have Length
        ' 3.
        Assert.Equal("3,3", list.GetItemsString("Length"))
        list.SelectAll(True)
        ' With every item ticked, the text is "Alle" instead of a list of values.
        Assert.Equal("Alle", list.GetItemsString("Length"))
        ' The predicate overload unticks everything, and the text becomes "Keine".
        list.SelectAll(Function(s) False)
        Assert.Equal("Keine", list.GetItemsString("Length"))
    End Sub

End Class
