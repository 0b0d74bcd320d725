''' <summary>
''' Entity row for an agenda item that belongs to an EventUID and may point to another agenda item
''' through the nullable ParentAgendaUID; an item without one has no parent. Agenden1 is a
''' collection of the same type and Agenden2 a single reference, so items can nest. Both collections
''' start as empty HashSets, so new instances never return Nothing for them, and adding the same
''' object twice keeps only one entry.
''' </summary>
Public Class Agenden
    Public Property AgendaUID As System.Guid
    Public Property EventUID As System.Guid
    Public Property TOP As Integer
    Public Property ParentAgendaUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Start As Nullable(Of Date)
    Public Property Ende As Nullable(Of Date)
    Public Property Bemerkung As String
    Public Property Status As Integer
    Public Property ErstelltAm As Date
    Public Property ErstelltVon As System.Guid
    Public Property Text As String

    Public Overridable Property Agenden1 As ICollection(Of Agenden) = New HashSet(Of Agenden)
    Public Overridable Property Agenden2 As Agenden
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)
    Public Overridable Property Events As Events
End Class
