' Sort direction. Ascending is 0, the default of an unset value.
Namespace TaskManagement

    Public Enum SortOrders
        Ascending
        Descending
    End Enum

End Namespace
