' Holds one Lebenslauf station as plain properties: Guid keys, a required Beginn date with
' optional end dates, integer codes, free-text organisation and description fields, and
' overridable references to related Gruppen, Kategorien, grades and other stations.
Option Explicit On
Option Strict On
Imports System
Imports System.Collections.Generic

Partial Public Class LebenslaufStationen
    Public Property StationUID() As Guid
    Public Property LebenslaufUID() As Guid
    ''' <summary>
    ''' KategorieUID, GruppeUID and ParentStationUID are nullable, so a station can exist without a
    ''' category, group or parent; Nothing means none is set.
    ''' </summary>
    Public Property KategorieUID() As Guid?
    Public Property GruppeUID() As Guid?
    Public Property ParentStationUID() As Guid?
    ''' <summary>
    ''' Beginn is a non-nullable Date, so it always has a value (Date.MinValue if never assigned),
    ''' while both end dates may stay Nothing.
    ''' </summary>
    Public Property Beginn() As Date
    Public Property VoraussichtlichesEnde() As Date?
    Public Property Ende() As Date?
    Public Property Stationstyp() As Integer
    Public Property Markierung() As Integer
    Public Property Status() As Integer
    Public Property Wert() As Integer
    Public Property Faktor() As Integer
    Public Property SortId() As Integer
    Public Property Sichtbarkeitslevel() As Integer
    Public Property Organisationstyp() As Integer
    Public Property Organisationsname() As String
    Public Property OrganisationsnameLang() As String
    Public Property OrganisationsKürzel() As String
    Public Property Abteilung() As String
    Public Property Strasse() As String
    Public Property PLZ() As String
    Public Property Ort() As String
    Public Property Ansprechpartner() As String
    Public Property Position() As String
    Public Property Tätigkeitsbeschreibung() As String
    Public Property Abschluss() As String
    Public Property Notiz() As String
    Public Property Bemerkung() As String
    Public Property Kommentar() As String
    Public Property Titel() As String
    Public Property TitelLang() As String

    ''' <summary>
    ''' Collections start as empty HashSets, so a new instance can be added to without a null check.
    ''' </summary>
    Public Overridable Property ADR_Fachnoten() As ICollection(Of ADR_Fachnoten) = New HashSet(Of ADR_Fachnoten)
    Public Overridable Property Gruppen() As Gruppen
    Public Overridable Property Kategorien() As Kategorien
    ''' <summary>
    ''' The class refers to its own type: LebenslaufStationen1 holds a set of stations and
    ''' LebenslaufStationen2 a single one.
    ''' </summary>
    Public Overridable Property LebenslaufStationen1() As ICollection(Of LebenslaufStationen) = New HashSet(Of LebenslaufStationen)
    Public Overridable Property LebenslaufStationen2() As LebenslaufStationen
    Public Overridable Property Noten() As ICollection(Of Noten) = New HashSet(Of Noten)
End Class
