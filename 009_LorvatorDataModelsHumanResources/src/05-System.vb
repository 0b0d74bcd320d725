' Declares plain data classes for FST_Fehlgründe, FST_EntlohnungsKostengruppen, the document-type
' trio and FST_ExportDefinitionen. Each class has a Guid key, display fields such as Bezeichnung,
' SortId and Farbe, and a Storno flag. FST_DokumentArten points to its category, group, department
' and business twice: once through UID properties and once through object properties. Category and
' group hold the reverse collection of document types, so the two sides describe the same link.
' Option Strict and Option Explicit make every variable declared and every narrowing conversion
' explicit.
Option Strict On
Option Explicit On

Imports Lorvator.Statics.Properties
Imports System.ComponentModel.DataAnnotations
#Region "People"

#Region "FST_Firmen"
#End Region

#End Region

#Region "Structure"

#Region "FST_Fehlgründe"
Public Class FST_Fehlgründe
    Public Property FehlgrundUID As Guid

    Public Property FehlgrundId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Typ As Integer
    Public Property Anfragestandard As Boolean
    Public Property Favorit As Boolean
    Public Property Anzeigestufe As Integer
    Public Property Bezahlt As Boolean
    Public Property Kostenfaktor As Double
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Zeitkontofaktor As Double
    Public Property Fehltag As Double
    ''' <summary>
    ''' Nullable, so an unset value stays distinct from zero, unlike the other Integer fields.
    ''' </summary>
    Public Property ExportID As Integer?
    Public Property ExportKürzel As String
    Public Property Bemerkung As String
    ''' <summary>
    ''' Holds the key of the same company that the FST_Firmen member below refers to by object.
    ''' </summary>
    Public Property FirmaUID As Guid

    Public Property Storno As Boolean

    'Navigator
    Public Overridable Property ADR_Fehlzeiten As ICollection(Of ADR_Fehlzeiten) = New HashSet(Of ADR_Fehlzeiten)
    ''' <summary>
    ''' Overridable lets a derived type replace these members; the Guid key above is set
    ''' independently.
    ''' </summary>
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property FST_Abrechnungsmodelle_Fehlgründe As ICollection(Of FST_Abrechnungsmodelle_Fehlgründe) = New HashSet(Of FST_Abrechnungsmodelle_Fehlgründe)
End Class
#End Region

#Region "FST_EntlohnungsKostengruppen"
''' <summary>
''' Unlike its neighbours it has no navigation members and no Id or Kürzel, so nothing here links it
''' to other classes.
''' </summary>
Public Class FST_EntlohnungsKostengruppen
    Public Property EntlohnungsKostengruppeUID As Guid

    Public Property Bezeichnung As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Stundenlohn As Double
    Public Property Stundenkosten As Double
    Public Property Sichtbarkeitsstufe As Integer

    Public Property Storno As Boolean
End Class
#End Region


#Region "FST_Betriebe"

#End Region

#Region "FST_Vorschlagsgruppen"

#End Region

#Region "FST_DokumentArtKategorien"
Public Class FST_DokumentArtKategorien
    Public Property DokumentArtKategorieUID As Guid

    Public Property DokumentArtKategorieId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer

    Public Property Storno As Boolean

    'Navigator
    Public Overridable Property FST_DokumentArten As ICollection(Of FST_DokumentArten) = New HashSet(Of FST_DokumentArten)
End Class
#End Region

#Region "FST_DokumentArtGruppen"
Public Class FST_DokumentArtGruppen
    Public Property DokumentArtGruppeUID As Guid

    Public Property DokumentArtGruppeId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer

    Public Property Storno As Boolean

    'Navigator
    Public Overridable Property FST_DokumentArten As ICollection(Of FST_DokumentArten) = New HashSet(Of FST_DokumentArten)
End Class
#End Region

#Region "FST_DokumentArten"
Public Class FST_DokumentArten
    Public Property DokumentArtUID As Guid
    ''' <summary>
    ''' These keys are non-nullable Guids, so every document type always carries a value for
    ''' business, department, category and group.
    ''' </summary>
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property DokumentArtKategorieUID As Guid
    Public Property DokumentArtGruppeUID As Guid

    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Wichtigkeit As Integer
    Public Property WichtigFür As Integer
    Public Property GültigAbNotwendig As Boolean
    Public Property GültigBisNotwendig As Boolean
    Public Property StandardBeiNeuanlage As Boolean

    Public Property Storno As Boolean

    'Navigator
    Public Overridable Property ADR_NotwendigeUnterlagen As ICollection(Of ADR_NotwendigeUnterlagen) = New HashSet(Of ADR_NotwendigeUnterlagen)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_DokumentArtGruppen As FST_DokumentArtGruppen
    Public Overridable Property FST_DokumentArtKategorien As FST_DokumentArtKategorien
    ''' <summary>
    ''' A many-valued link with no matching UID property in this class, unlike the four single links
    ''' above it.
    ''' </summary>
    Public Overridable Property FST_Vorschlagsgruppen As ICollection(Of FST_Vorschlagsgruppen) = New HashSet(Of FST_Vorschlagsgruppen)
End Class
#End Region

#Region "FST_ExportDefinitionen"
''' <summary>
''' Has only key, text fields and Storno, with no navigation members.
''' </summary>
Public Class FST_ExportDefinitionen

    Public Property ExportDefinitionUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Storno As Boolean

End Class
#End Region


#End Region

#Region "Organisation"

#Region "FST_Abteilungen"

#End Region

#End Region
