''' <summary>
''' Join row between Kundenprojekte and Events, keyed by ZuweisungUID, with navigation references to
''' both sides and no other data.
''' </summary>
Public Class KundenprojektEvents
    Public Property ZuweisungUID As Guid
    Public Property KundenprojektUID As Guid
    Public Property EventUID As Guid


    Public Overridable Property Kundenprojekte As Kundenprojekte
    Public Overridable Property Events As Events

End Class
