''' <summary>
''' Alle möglichen Rechte und Funktionen, die einem CI-User zugewiesen werden können
''' </summary>
Public Class FST_RechteFunktionen

#Region "automatisch generierte Felder"

#Region "Eigenschaften"

#Region "RechteFunktionenUID"

    ''' <summary>
    ''' Unique Index
    ''' </summary>
    ''' <remarks>NOT NULL</remarks>
    Public Property RechteFunktionenUID As System.Guid

#End Region

#Region "Bezeichnung"

    ''' <remarks>NOT NULL</remarks>
    Public Property Bezeichnung As String

#End Region

#Region "SortId"

    ''' <remarks>NOT NULL</remarks>
    Public Property SortId As Integer

#End Region

#Region "Hinweis"

    ''' <summary>
    ''' Optional note and the only field here that may be Nothing. Unlike the other lookup
    ''' classes, this one has no Storno flag.
    ''' </summary>
    Public Property Hinweis As String

#End Region

#End Region

#Region "Beziehungen"

#Region "ADR_RechteFunktionen"

    ''' <summary>
    ''' Zuordnung von Adressdatensatz (Klienten) und RechteFunktionen
    ''' </summary>
    Public Overridable Property ADR_RechteFunktionen As ICollection(Of DataModels.HumanResources.ADR_RechteFunktionen) = New HashSet(Of DataModels.HumanResources.ADR_RechteFunktionen)

#End Region

#End Region

#End Region

#Region "manuell ergänzte Funktionen"

#End Region

End Class
