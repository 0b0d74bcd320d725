''' <summary>
''' Describes a Guid-keyed entry with text, an integer colour, a sort order and a Storno flag, plus
''' two collections of linked objects that start empty.
''' </summary>
Public Class Branchen
    Public Property BrancheUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Storno As Boolean
    Public Overridable Property Kunden As ICollection(Of HumanResources.Kunden) = New HashSet(Of HumanResources.Kunden)
    Public Overridable Property FST_Betriebe As ICollection(Of HumanResources.FST_Betriebe) = New HashSet(Of HumanResources.FST_Betriebe)
End Class
