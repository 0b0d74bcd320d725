Namespace Reports.Common
''' <summary>
''' List is the first member, value zero, and is therefore the default.
''' </summary>
Public Enum NoteListTyp

    ''' <summary>
    ''' Notes and reminders of selected note will be used
    ''' </summary>
    List

    ''' <summary>
    ''' Notes (with reminder) in context of selected note will be used
    ''' </summary>
    FullList

End Enum
End Namespace
