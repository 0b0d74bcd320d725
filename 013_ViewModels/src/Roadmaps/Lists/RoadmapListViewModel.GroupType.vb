Namespace Roadmaps.Lists

    Partial Public Class RoadmapListViewModel

        ''' <summary>
        ''' Each member has an explicit Integer value, so reordering the members keeps the numbers
        ''' stored or compared elsewhere unchanged.
        ''' </summary>
        Public Enum GroupType As Integer
            None = 0
            State = 1
            Category = 2
            Group = 3
        End Enum

    End Class
End Namespace
