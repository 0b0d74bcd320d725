''' <summary>
''' Tab identifiers for the task board, numbered explicitly from 0 to 6.
''' </summary>
Public Enum TaskBoardTabs
    Notes = 0
    Meetings = 1
    Documents = 2
    ContentData = 3
    TreeList = 4
    Bookings = 5
    Mails = 6
End Enum
