' Exposes the simple list repository through one read-only property.
Namespace SimpleList

    Public Interface ISimpleListDataComponent

        ReadOnly Property SimpleLists As ISimpleListRepository

    End Interface

End Namespace
