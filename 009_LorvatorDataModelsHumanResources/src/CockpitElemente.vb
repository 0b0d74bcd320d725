' Data class for one cockpit element with a Guid key, six optional Guid references, text fields,
' and integers for ordering, visibility and table placement. Six Overridable navigation properties
' expose the referenced records. It holds no logic of its own.
Imports System

Public Class CockpitElemente
    Public Property CockpitElementUID As Guid
    ''' <summary>
    ''' These six reference keys are Nullable, so an element may point to any subset of them,
    ''' including none.
    ''' </summary>
    Public Property KostenstelleUID As Nullable(Of Guid)
    Public Property SymbolUID As Nullable(Of Guid)
    Public Property GeldkontoUID As Nullable(Of Guid)
    Public Property KontoUID As Nullable(Of Guid)
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Aktuell As Boolean
    Public Property Sichtbarkeitslevel As Integer
    Public Property TabellenNr As Integer
    Public Property Tabellenzeile As Integer
    Public Property Inhalt As Integer

    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Konten As Konten
    Public Overridable Property Symbole As Symbole
    Public Overridable Property Geldkonten As Geldkonten
End Class
