' Score card records: one holds a card's name, color, ordering and note, the other, keyed by
' CardId, the titles and colors of its X, Y and size axes.
Imports System
Namespace ScoreSystem
Public Class ScoreCard
    Public Property Id As Guid
    Public Property Name As String
    Public Property Shortname As String
    Public Property Color As Integer
    Public Property SortId As Integer
    Public Property Note As String
End Class

Public Class ScoreCardAxisDescriptions
    Public Property CardId As Guid
    Public Property XTitle As String
    Public Property XColor As Integer
    Public Property YTitle As String
    Public Property YColor As Integer
    Public Property SizeTitle As String
    Public Property SizeColor As Integer
End Class
End Namespace
