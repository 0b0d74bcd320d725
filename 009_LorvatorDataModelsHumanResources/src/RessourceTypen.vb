''' <summary>
''' Resource type record with a planning flag, a sort order and an integer colour; its Ressourcen
''' collection starts as an empty HashSet.
''' </summary>
Public Class RessourceTypen

    Public Property TypUID As Guid

    Public Property Bezeichnung As String

    Public Property IstPlanungstyp As Boolean

    Public Property SortId As Integer

    Public Property Farbe As Integer

    Public Overridable Property Ressourcen As ICollection(Of Ressourcen) = New HashSet(Of Ressourcen)

End Class
