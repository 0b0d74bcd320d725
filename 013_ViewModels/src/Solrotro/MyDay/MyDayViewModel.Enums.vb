Namespace Solrotro.MyDay
Partial Public Class MyDayViewModel

    Public Enum GroupingTyp
        Context
        [Date]
        Folder
        [Type]
        Project
    End Enum

    ''' <summary>
    ''' The Mode of the MyDayViewModel
    ''' </summary>
    Public Enum ViewModes
        Simple
        Full
    End Enum

End Class
End Namespace
