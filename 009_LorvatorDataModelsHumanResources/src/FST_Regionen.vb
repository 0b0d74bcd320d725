''' <summary>
''' Describes a region row keyed by RegionUID, with Bezeichnung, Kürzel, an Integer colour value,
''' SortId and a Storno flag, all marked NOT NULL. The three collections FST_Betriebe,
''' FST_SondertageKategorien and BesondereTage are the many sides tied to one region. Each starts as
''' an empty HashSet, so a newly created instance can be iterated or added to without a null check.
''' Because the setters are public, assigning another collection replaces that empty set.
''' </summary>
Public Class FST_Regionen

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "RegionUID"

    ''' <remarks>NOT NULL</remarks>
    Public Property RegionUID As System.Guid

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

#End Region

#Region "Kürzel"

    ''' <remarks>NOT NULL</remarks>
    Public Property Kürzel As String

#End Region

#Region "Farbe"

    ''' <remarks>NOT NULL</remarks>
    Public Property Farbe As Integer

#End Region

#Region "SortId"

    ''' <remarks>NOT NULL</remarks>
    Public Property SortId As Integer

#End Region

#Region "Storno"

    ''' <remarks>NOT NULL</remarks>
    Public Property Storno As Boolean

#End Region

#End Region

#Region "Beziehungen"

#Region "FST_Betriebe"

    Public Overridable Property FST_Betriebe As ICollection(Of DataModels.HumanResources.FST_Betriebe) = New HashSet(Of DataModels.HumanResources.FST_Betriebe)

#End Region

#Region "FST_SondertageKategorien"

    Public Overridable Property FST_SondertageKategorien As ICollection(Of DataModels.HumanResources.FST_SondertageKategorien) = New HashSet(Of DataModels.HumanResources.FST_SondertageKategorien)

#End Region

#Region "BesondereTage"

    Public Overridable Property BesondereTage As ICollection(Of DataModels.HumanResources.BesondereTage) = New HashSet(Of DataModels.HumanResources.BesondereTage)

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
