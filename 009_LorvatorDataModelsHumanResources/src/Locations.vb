' Holds one location record as plain properties: a Guid key, an optional PartnerUID, text and
' integer fields, an optional validity range, optional coordinates and navigation members to
' related records. Each collection member starts as an empty HashSet, so a new object can be added
' to without a null check, while the single Kunden reference starts as Nothing.
Option Strict On

Imports System.ComponentModel.DataAnnotations

Public Class Locations

    Public Property LocationUID As Guid
    Public Property PartnerUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property MaximaleGäste As Integer
    ''' <summary>
    ''' Either bound may be Nothing, and nothing here keeps GültigAb before GültigBis.
    ''' </summary>
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property Ansprechpartner As String
    Public Property Telefon As String
    Public Property GästeHinweis As String
    Public Property MitarbeiterHinweis As String
    Public Property Notiz As String
    Public Property Typ As Integer
    Public Property ParkInfo As String
    Public Property Standardpreis As Single
    Public Property Webseite As String
    Public Property Email As String
    ''' <summary>
    ''' Latitude and Longitude are nullable separately, so one can be set while the other is
    ''' Nothing; readers should check both.
    ''' </summary>
    Public Property Latitude As Nullable(Of Double)
    Public Property Longitude As Nullable(Of Double)
    Public Overridable Property FST_Arbeitsplätze As ICollection(Of FST_Arbeitsplätze) = New HashSet(Of FST_Arbeitsplätze)
    Public Overridable Property Kunden As Kunden
    Public Overridable Property TeilnehmerUnterkünfte As ICollection(Of TeilnehmerUnterkünfte) = New HashSet(Of TeilnehmerUnterkünfte)
    Public Overridable Property Eventlocations As ICollection(Of Eventlocations) = New HashSet(Of Eventlocations)
    Public Overridable Property MapMarker As ICollection(Of MapMarker) = New HashSet(Of MapMarker)

End Class
