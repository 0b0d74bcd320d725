' Pairs two Guid-keyed maps, each holding a duplicate-free set of dates.
Namespace Holidays
    Public Class HolidaysResult
        Public Holidays1 As Dictionary(Of Guid, HashSet(Of Date))
        Public Holidays2 As Dictionary(Of Guid, HashSet(Of Date))
    End Class
End Namespace
