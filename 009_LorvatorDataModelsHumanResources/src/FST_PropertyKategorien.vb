''' <summary>
''' Eigenschaftskategorie
''' </summary>
Public Class FST_PropertyKategorien

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "PropertyKategorieUID"

    ''' <summary>
    ''' Unique Index
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyKategorieUID As System.Guid

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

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

#Region "FST_Properties"

    ''' <summary>
    ''' Eigenschaften/Kompetenzen
    ''' </summary>
    Public Overridable Property FST_Properties As ICollection(Of DataModels.HumanResources.FST_Properties) = New HashSet(Of DataModels.HumanResources.FST_Properties)

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
