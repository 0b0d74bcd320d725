' Holds one group of feeds with its icon, name, category, colour and item counts.
Namespace Solrotro.SolrotroModels
Public Class SolrotroFeedGroup
    Public Property GroupUID As Guid
    Public Property GroupIcon As Byte()
    Public Property GroupName As String
    Public Property Category As SolrotroFeedCategories
    Public Property Color As Integer
    Public Property ItemsOnHold As Integer
    Public Property NewItems As Integer
    ''' <summary>
    ''' This is a field rather than a property, and each group gets its own empty set of unread feed
    ''' ids.
    ''' </summary>
    Public UnreadFeedsInGroup As New HashSet(Of Guid)
End Class
End Namespace
