''' <summary>
''' Holds one unit of a day split: a Decimal unit value and a count. StückelungUID ties it to its
''' Tagesstückelungen parent.
''' </summary>
Public Class TagesstückelungEinheiten

    Public Property EinheitUID As Guid

    Public Property StückelungUID As Guid

    Public Property EinheitenWert As Decimal

    Public Property Anzahl As Int32

#Region "Navigationsproperties"

    Public Overridable Property Tagesstückelungen As Tagesstückelungen

#End Region

End Class
