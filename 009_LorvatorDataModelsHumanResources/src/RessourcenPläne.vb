''' <summary>
''' Resource plan that belongs to one FST_Betriebe row through BetriebUID and optionally to an area;
''' because BereichUID is nullable, RessourcenBereiche may be Nothing. It holds guest and lost-seat
''' counts as plain integers and two collections, reserved plans and resource assignments, both
''' created empty.
''' </summary>
Public Class RessourcenPläne

    Public Property RessourcenPlanUID As Guid

    Public Property BetriebUID As Guid

    Public Property BereichUID As Nullable(Of Guid)

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Integer
    Public Property AnzahlGäste As Integer

    Public Property VerlorenePlätze As Integer

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property ReservierteRessourcenPläne As ICollection(Of ReservierteRessourcenPläne) = New HashSet(Of ReservierteRessourcenPläne)

    Public Overridable Property RessourcenBereiche As RessourcenBereiche

    Public Overridable Property RessourcenPlanRessourcen As ICollection(Of RessourcenPlanRessourcen) = New HashSet(Of RessourcenPlanRessourcen)

End Class
