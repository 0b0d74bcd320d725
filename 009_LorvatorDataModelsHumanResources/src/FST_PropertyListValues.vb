''' <summary>
''' Holds one entry of a value list attached to a property. PropertyUID points to the owning
''' FST_Properties row, which is also reachable through the FST_Properties reference; that class's
''' FST_PropertyListValues collection is the reverse side. SortId orders the entries, Storno is a
''' Boolean flag, and Info is the only scalar field not marked NOT NULL.
''' </summary>
Public Class FST_PropertyListValues

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "PropertyListValueUID"

    ''' <summary>
    ''' Unique Index
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyListValueUID As System.Guid

#End Region

#Region "PropertyUID"

    ''' <remarks>NOT NULL</remarks>
    Public Property PropertyUID As System.Guid

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

#End Region

#Region "SortId"

    ''' <remarks>NOT NULL</remarks>
    Public Property SortId As Integer

#End Region

#Region "Info"

    Public Property Info As String

#End Region

#Region "Storno"

    ''' <remarks>NOT NULL</remarks>
    Public Property Storno As Boolean

#End Region

#End Region

#Region "Beziehungen"

#Region "FST_Properties"

    Public Overridable Property FST_Properties As DataModels.HumanResources.FST_Properties

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
