' Describes a seating plan as a flat record of its display fields, notes, type and raw diagram
' bytes, plus the optional room it belongs to with that room's and its business's display fields.
' Copy gives a shallow clone.
Imports HumanResourcesEnums.Rooms



Namespace Rooms
Public Class SeatingPlan

    Public Property Id As Guid
    Public Property CreatorUID As Guid
    Public Property Color As Integer
    Public Property CreatedAt As Date
    Public Property DiagramData As Byte()
    Public Property Name As String
    Public Property NoteInternal As String
    Public Property NoteExternal As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property Type As SeatingPlanTypes


    Public Property RoomId As Guid?
    Public Property RoomColor As Integer
    Public Property RoomName As String
    Public Property RoomSortId As Integer

    Public Property RoomBusinessColor As Integer
    Public Property RoomBusinessName As String

    ''' <summary>
    ''' MemberwiseClone shares the DiagramData array, so editing bytes in one copy shows in the
    ''' other, while assigning a new array to one leaves the other untouched.
    ''' </summary>
    Public Function Copy() As SeatingPlan
        Return CType(Me.MemberwiseClone, SeatingPlan)
    End Function

End Class
End Namespace
