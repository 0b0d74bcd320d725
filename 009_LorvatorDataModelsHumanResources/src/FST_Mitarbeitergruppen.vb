' Holds one Mitarbeitergruppe record with display columns and a Storno flag, plus four collections
' of records that point back to it.
Imports Lorvator.Enums

Public Class FST_Mitarbeitergruppen

    Public Property MitarbeitergruppeUID As Guid
    Public Property MitarbeitergruppeId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean

    ''' <summary>
    ''' Each collection starts as a new empty HashSet, so Add works on a fresh instance. Adding the
    ''' same object twice keeps only one entry unless the element type overrides equality.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property FST_Abrechnungsmodelle_Standardzuweisungen As ICollection(Of FST_Abrechnungsmodelle_Standardzuweisungen) = New HashSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)
    Public Overridable Property FST_LohnartenVorgaben As ICollection(Of FST_LohnartenVorgaben) = New HashSet(Of FST_LohnartenVorgaben)
    Public Overridable Property FST_Mitarbeiterrollen_Standardzuweisungen As ICollection(Of FST_Mitarbeiterrollen_Standardzuweisungen) = New HashSet(Of FST_Mitarbeiterrollen_Standardzuweisungen)

End Class
