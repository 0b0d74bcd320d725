''' <summary>
''' Lookup record for an employee sort group with label, abbreviation, sort position, integer colour
''' and Storno flag; ADR_Beschäftigungen starts as an empty HashSet, never Nothing.
''' </summary>
Public Class FST_MitarbeiterSortiergruppen
    Public Property MitarbeiterSortiergruppeUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean

    'dependent entities (has optional dependents)
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of HumanResources.ADR_Beschäftigungen) = New HashSet(Of HumanResources.ADR_Beschäftigungen)
End Class
