' Keys a task list can be sorted on. Members carry implicit values counted from zero in
' declaration order. Inserting or reordering members shifts the numbers of every member after the
' change, which matters wherever the numeric value is stored.
Namespace TaskManagement

    Public Enum SortFields
        BusinessShortName
        BusinessSortId
        ContextName
        ContextShortName
        ContextSortId
        CreationDay
        CreatorName
        CreatorShortName
        Day
        DepartmentShortName
        DepartmentSortId
        EditorName
        EditorShortName
        EventName
        Id
        IdPrefix
        Kind
        LastCommentBy
        LastCommentDay
        LastEditBy
        LastEditDay
        Marker
        Name
        NumberOfAttachments
        Priority
        Reminder
        SortId
        SprintName
        SprintSortId
        SprintState
        Stars
        StateName
        StateSortId
        TeamName
        TypeName
        TypeSortId
    End Enum

End Namespace
