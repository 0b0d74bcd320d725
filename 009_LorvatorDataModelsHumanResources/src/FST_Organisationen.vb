''' <summary>
''' Organisation record keyed by OrganisationUID holding label, abbreviation, colour, address
''' fields, GLKundennummer and three image byte arrays (Icon, Logo, Header) that may be Nothing. It
''' hangs under one FST and has FST_Firmen as required dependents, while FragebogenZuordnungen and
''' BesondereTage are optional ones. All three collections start as empty HashSets, so a new
''' organisation can take child records straight away.
''' </summary>
Public Class FST_Organisationen
    'key
    Public Property OrganisationUID As System.Guid
    'scalar properties
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property Icon As Byte()
    Public Property GLKundennummer As String
    Public Property Straße As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Logo As Byte()
    Public Property Header As Byte()
    Public Property Storno As Boolean
    'principal entity (required)
    Public Overridable Property FST As HumanResources.FST
    'dependent entities (has required dependents)
    Public Overridable Property FST_Firmen As ICollection(Of HumanResources.FST_Firmen) = New HashSet(Of HumanResources.FST_Firmen)
    'dependent entities (have optional dependents)
    Public Overridable Property FragebogenZuordnungen As ICollection(Of Global.Lorvator.DataModels.HumanResources.FragebogenZuordnungen) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.FragebogenZuordnungen)
    Public Overridable Property BesondereTage As ICollection(Of Global.Lorvator.DataModels.HumanResources.BesondereTage) = New HashSet(Of Global.Lorvator.DataModels.HumanResources.BesondereTage)
End Class
