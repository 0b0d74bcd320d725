''' <summary>
''' Links one Tasks record to one Kunden record through required keys, with optional Kundenbetriebe
''' and Ansprechpartner keys; lacking a constructor, all four references start as Nothing.
''' </summary>
Public Class TaskKunden

    Public Property ZuweisungUID() As Guid
    Public Property TaskUID() As Guid
    Public Property KundeUID() As Guid
    Public Property KundenBetriebUID() As Guid?
    Public Property AnsprechpartnerUID() As Guid?

    Public Overridable Property Ansprechpartner() As Ansprechpartner
    Public Overridable Property Kunden() As Kunden
    Public Overridable Property Kundenbetriebe() As Kundenbetriebe
    Public Overridable Property Tasks() As Tasks
End Class
