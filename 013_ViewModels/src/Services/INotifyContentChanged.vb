' Signals a content change through a single callback that takes no arguments.
Namespace Services
    Public interface INotifyContentChanged

        Sub OnContentChanged()

    End Interface
End NameSpace
