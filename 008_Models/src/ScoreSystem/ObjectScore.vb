' Records one score value with a factor and notes for an object identified by link type and Guid,
' under a score type Guid.
Imports HumanResourcesEnums
Imports System

Namespace ScoreSystem
Public Class ObjectScore
    Public Property Id As Guid
    Public Property ObjectType As ObjectScoreLinkTyp
    Public Property ObjectId As Guid
    Public Property ScoreTypId As Guid
    Public Property Value As Single
    Public Property Factor As Single
    Public Property Note As String
    Public Property Comment As String

End Class
End Namespace
