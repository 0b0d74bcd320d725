''' <summary>
''' Area record that groups resources and resource plans, with a label, a short code, a sort order,
''' a colour and a note; both collections start empty, so additions need no null check.
''' </summary>
Public Class RessourcenBereiche

    Public Property BereichUID As Guid

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property Farbe As Integer

    Public Property Notiz As String

    Public Overridable Property Ressourcen As ICollection(Of Ressourcen) = New HashSet(Of Ressourcen)

    Public Overridable Property RessourcenPläne As ICollection(Of RessourcenPläne) = New HashSet(Of RessourcenPläne)
End Class
