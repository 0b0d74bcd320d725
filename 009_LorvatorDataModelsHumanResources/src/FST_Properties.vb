''' <summary>
''' Eigenschaften
''' </summary>
Public Class FST_Properties

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "PropertyUID"

    ''' <summary>
    ''' Unique Index
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyUID As System.Guid

#End Region

#Region "Typ"

    ''' <remarks>NOT NULL</remarks>
    Public Property Typ As Integer

#End Region

#Region "Gültigkeitsbereich"

    ''' <remarks>NOT NULL</remarks>
    Public Property Gültigkeitsbereich As Integer

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

#End Region

#Region "Kürzel"

    ''' <remarks>NOT NULL</remarks>
    Public Property Kürzel As String

#End Region

#Region "PropertyKategorieUID"

    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyKategorieUID As System.Guid

#End Region

#Region "PropertyGruppeUID"

    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyGruppeUID As System.Guid

#End Region

#Region "SortId"

    ''' <remarks>NOT NULL</remarks>
    Public Property SortId As Integer

#End Region

#Region "Farbe"

    ''' <remarks>NOT NULL</remarks>
    Public Property Farbe As Integer

#End Region

#Region "Icon"

    ''' <summary>
    ''' Optional image data. Unlike the other fields it has no NOT NULL remark, so it may be
    ''' Nothing, and code that draws the property must handle a missing icon. Farbe is always
    ''' set and can serve for display instead.
    ''' </summary>
    Public Property Icon As Byte()

#End Region

#Region "Hinweis"

    ''' <summary>
    ''' Optional free-text note. Unlike Bezeichnung and Kürzel it may be Nothing, so string
    ''' operations on it need a null check first.
    ''' </summary>
    Public Property Hinweis As String

#End Region

#Region "BetriebUID"

    ''' <summary>
    ''' zugewiesener Betrieb, wenn Gültigkeitsbereich=2
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property BetriebUID As System.Guid

#End Region

#Region "AbteilungUID"

    ''' <summary>
    ''' MA/DV-Zugehörigkeit zur Abteilung, wenn Gültigkeitsbereich=2 
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property AbteilungUID As System.Guid

#End Region

#Region "Aktiv"

    ''' <summary>
    ''' für zukünftige Verwendung
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property Aktiv As Boolean

#End Region

#Region "WertTyp"

    ''' <remarks>NOT NULL</remarks>
    Public Property WertTyp As Integer

#End Region

#Region "Storno"

    ''' <remarks>NOT NULL</remarks>
    Public Property Storno As Boolean

#End Region

#Region "SpracheUID"

    ''' <summary>
    ''' Nationalität
    ''' </summary>
    Public Property SpracheUID As System.Nullable(Of System.Guid)

#End Region

#End Region

#Region "Beziehungen"

#Region "ADR_Properties"

    ''' <summary>
    ''' Adressdaten zugeordnete Eigenschaften
    ''' </summary>
    Public Overridable Property ADR_Properties As ICollection(Of DataModels.HumanResources.ADR_Properties) = New HashSet(Of DataModels.HumanResources.ADR_Properties)

#End Region

#Region "FST_PropertyGruppen"

    ''' <summary>
    ''' Eigenschaftsgruppen
    ''' </summary>
    Public Overridable Property FST_PropertyGruppen As DataModels.HumanResources.FST_PropertyGruppen

#End Region

#Region "FST_PropertyKategorien"

    ''' <summary>
    ''' Eigenschaftskategorien
    ''' </summary>
    Public Overridable Property FST_PropertyKategorien As DataModels.HumanResources.FST_PropertyKategorien

#End Region

#Region "FST_PropertyListValues"

    ''' <summary>
    ''' Listeneinträge, die für ListBox-Felder gepflegt werden können
    ''' </summary>
    Public Overridable Property FST_PropertyListValues As ICollection(Of DataModels.HumanResources.FST_PropertyListValues) = New HashSet(Of DataModels.HumanResources.FST_PropertyListValues)

#End Region

#Region "Kompetenzanforderungen"

    ''' <summary>
    ''' Kompetenzen, die im Soll- und Anforderungsprofil gepflegt werden können
    ''' </summary>
    Public Overridable Property Kompetenzanforderungen As ICollection(Of DataModels.HumanResources.Kompetenzanforderungen) = New HashSet(Of DataModels.HumanResources.Kompetenzanforderungen)

#End Region

#Region "Stellenanforderungen"

    ''' <summary>
    ''' Eigenschaften zur Profilbildung eine Stelle
    ''' </summary>
    Public Overridable Property Stellenanforderungen As ICollection(Of DataModels.HumanResources.Stellenanforderungen) = New HashSet(Of DataModels.HumanResources.Stellenanforderungen)

#End Region

#Region "Sprachen"

    ''' <summary>
    ''' Sprache zur Nationalität
    ''' </summary>
    Public Overridable Property Sprachen As DataModels.HumanResources.Sprachen

#End Region

#Region "Bewerbereigenschaften"

    ''' <summary>
    ''' Chancen und Schwächen eines Bewerbers
    ''' </summary>
    Public Overridable Property Bewerbereigenschaften As ICollection(Of DataModels.HumanResources.Bewerbereigenschaften) = New HashSet(Of DataModels.HumanResources.Bewerbereigenschaften)

#End Region

#Region "FST_AnforderungsprofilKompetenzen"

    ''' <summary>
    ''' Soll- und Anforderungsprofile für Dienstverhältnisse (pendant zum Stellenprofil)
    ''' </summary>
    Public Overridable Property FST_AnforderungsprofilKompetenzen As ICollection(Of DataModels.HumanResources.FST_AnforderungsprofilKompetenzen) = New HashSet(Of DataModels.HumanResources.FST_AnforderungsprofilKompetenzen)

#End Region

#Region "ADR_FamilienmitgliedProperties"

    ''' <summary>
    ''' Family-member records that carry this property. The collection starts as an empty
    ''' HashSet, so a new instance can be added to or iterated before any load. Overridable lets
    ''' Entity Framework replace the property with a lazy-loading proxy, so it must stay
    ''' Overridable.
    ''' </summary>
    Public Overridable Property ADR_FamilienmitgliedProperties As ICollection(Of DataModels.HumanResources.ADR_FamilienmitgliedProperties) = New HashSet(Of DataModels.HumanResources.ADR_FamilienmitgliedProperties)

#End Region

#Region "Tageskompetenzvorlagen"

    ''' <summary>
    ''' Kompetenzen für Tageskompetenzvorlagen 
    ''' </summary>
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of DataModels.HumanResources.Tageskompetenzvorlagen) = New HashSet(Of DataModels.HumanResources.Tageskompetenzvorlagen)

#End Region

#Region "Tageskompetenzanforderungen"

    ''' <summary>
    ''' Tageskompetenzen
    ''' </summary>
    Public Overridable Property Tageskompetenzanforderungen As ICollection(Of DataModels.HumanResources.Tageskompetenzanforderungen) = New HashSet(Of DataModels.HumanResources.Tageskompetenzanforderungen)

#End Region

#Region "SollbedarfKompetenzbedarfe"

    ''' <summary>
    ''' Demand entries that refer to this property. The setter is public, so assigning Nothing
    ''' would replace the empty default, and callers that iterate without a check would then
    ''' fail. Keep it Overridable like the other navigation properties so lazy loading keeps
    ''' working.
    ''' </summary>
    Public Overridable Property SollbedarfKompetenzbedarfe As ICollection(Of DataModels.HumanResources.SollbedarfKompetenzbedarfe) = New HashSet(Of DataModels.HumanResources.SollbedarfKompetenzbedarfe)

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
