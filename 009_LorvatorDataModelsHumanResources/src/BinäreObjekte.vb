''' <summary>
''' Wraps a Guid-keyed byte array and lists linked objects in three collections, each starting empty
''' on a new instance so it can be added to at once.
''' </summary>
Public Class BinäreObjekte
    Public Property ObjektUID As Guid
    Public Property Daten As Byte()
    Public Overridable Property ADR_Aktendokumente As ICollection(Of HumanResources.ADR_Aktendokumente) = New HashSet(Of HumanResources.ADR_Aktendokumente)
    Public Overridable Property Personen As ICollection(Of HumanResources.Personen) = New HashSet(Of HumanResources.Personen)
    Public Overridable Property Anhänge As ICollection(Of HumanResources.Anhänge) = New HashSet(Of HumanResources.Anhänge)
End Class
