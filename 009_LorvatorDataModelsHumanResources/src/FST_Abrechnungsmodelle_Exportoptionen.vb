' Export settings for one model, with integer-coded booking and target fields, text fields, and
' references to the model, a Geldkonto and a Konto.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Exportoptionen
    Public Property ModellUID As System.Guid
    ''' <summary>
    ''' GeldkontoUID and KontoUID are nullable Guids, so a row can leave either account unset
    ''' (HasValue False); ModellUID, by contrast, always holds a value.
    ''' </summary>
    Public Property GeldkontoUID As System.Nullable(Of Guid)
    Public Property KontoUID As System.Nullable(Of Guid)
    Public Property Buchungsdatum As Integer
    Public Property ExportWert As Integer
    Public Property Ziel As Integer
    Public Property Buchungstext As String
    Public Property Buchungsnotiz As String
    Public Property ExportFeldArt As Integer
    Public Property ExportFeldDimension As Integer
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property Geldkonten As Geldkonten
    Public Overridable Property Konten As Konten

End Class
