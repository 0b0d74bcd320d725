''' <summary>
''' Holds short and long labels, Kürzel, SortId, an integer Farbe, ExterneId, an optional Von/Bis
''' date pair and a Storno flag. Kategorien and Gruppen are optional through nullable keys.
''' BerufZuordnungen and Stellen start as empty HashSets, so a new instance can be filled without a
''' null check.
''' </summary>
Public Class Berufe
    Public Property BerufUID As System.Guid
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property BezeichnungLang As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property ExterneId As Integer
    Public Property Ausbildungsberuf As Integer
    Public Property Von As Nullable(Of Date)
    Public Property Bis As Nullable(Of Date)
    Public Property Storno As Boolean

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property BerufZuordnungen As ICollection(Of BerufZuordnungen) = New HashSet(Of BerufZuordnungen)
    Public Overridable Property Stellen As ICollection(Of Stellen) = New HashSet(Of Stellen)

End Class
