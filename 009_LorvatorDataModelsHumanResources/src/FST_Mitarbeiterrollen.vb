' Describes an employee role keyed by RolleUID, carrying label, abbreviation, sort position,
' integer colour and a Storno flag. Three nullable Guids for category, group and type may stay
' unset, and the Kategorien, Gruppen and Typen navigation properties sit alongside them. Every
' collection of dependents is created as an empty HashSet, so rights, ADR rows and default
' assignments can be added to a freshly constructed role without a null check.
Imports System.ComponentModel.DataAnnotations.Schema

Public Class FST_Mitarbeiterrollen
    'key
    Public Property RolleUID As System.Guid
    'scalar properties
    Public Property KategorieUID As Nullable(Of System.Guid)
    ''' <summary>
    ''' Nothing here means the role belongs to no group; the same holds for KategorieUID and TypUID.
    ''' </summary>
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property TypUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    'dependent entities (one to many)
    Public Overridable Property ADR_Rollen As ICollection(Of HumanResources.ADR_Rollen) = New HashSet(Of HumanResources.ADR_Rollen)
    Public Overridable Property Gruppen As HumanResources.Gruppen
    Public Overridable Property Kategorien As HumanResources.Kategorien
    Public Overridable Property Typen As HumanResources.Typen
    'dependent entities (has required dependents)
    Public Overridable Property FST_MitarbeiterrollenRechte As ICollection(Of HumanResources.FST_MitarbeiterrollenRechte) = New HashSet(Of HumanResources.FST_MitarbeiterrollenRechte)
    'dependent entities (has optional dependents)
    Public Overridable Property ADR_Rechte As ICollection(Of HumanResources.ADR_Rechte) = New HashSet(Of HumanResources.ADR_Rechte)
    ''' <summary>
    ''' Rows that hand this role out by default for a given FirmaUID, BetriebUID and AbteilungUID
    ''' combination.
    ''' </summary>
    Public Overridable Property FST_Mitarbeiterrollen_Standardzuweisungen As ICollection(Of HumanResources.FST_Mitarbeiterrollen_Standardzuweisungen) = New HashSet(Of HumanResources.FST_Mitarbeiterrollen_Standardzuweisungen)
End Class
