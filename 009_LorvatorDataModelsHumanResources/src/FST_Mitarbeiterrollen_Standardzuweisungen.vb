''' <summary>
''' Assigns a role by default for one combination of FirmaUID, BetriebUID and AbteilungUID, all
''' three required as non-nullable Guids. MitarbeitergruppeUID and the integer Mitarbeiterkategorie
''' can narrow the rule further and stay Nothing when unused. Five navigation properties point at
''' the referenced company, site, department, group and role records.
''' </summary>
Public Class FST_Mitarbeiterrollen_Standardzuweisungen
    'key
    Public Property ZuweisungUID As System.Guid
    'required scalar properties
    Public Property RolleUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    'optional scalar properties
    Public Property MitarbeitergruppeUID As Nullable(Of System.Guid)
    Public Property Mitarbeiterkategorie As Nullable(Of Integer)
    'required dependent entities: Navigation Properties
    Public Overridable Property FST_Abteilungen As HumanResources.FST_Abteilungen
    Public Overridable Property FST_Betriebe As HumanResources.FST_Betriebe
    Public Overridable Property FST_Firmen As HumanResources.FST_Firmen
    Public Overridable Property FST_Mitarbeitergruppen As HumanResources.FST_Mitarbeitergruppen
    Public Overridable Property FST_Mitarbeiterrollen As HumanResources.FST_Mitarbeiterrollen
End Class
