' Holds one Lohnbestandteile record: a Guid key, optional category and group keys, integer-coded
' settings and a Bezeichnung, plus navigation members to Gruppen, Kategorien and three related
' collections. The collections start as empty HashSet instances, while the Gruppen and Kategorien
' references start as Nothing.
Option Strict On

Imports System.ComponentModel.DataAnnotations

Public Class Lohnbestandteile

    Public Property LohnbestandteilUID As Guid
    ''' <summary>
    ''' Nothing in this class ties these keys to the Kategorien and Gruppen objects, so each pair is
    ''' set independently.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    ''' <summary>
    ''' No range check applies to these integer codes; any Integer value is accepted.
    ''' </summary>
    Public Property Auszahlungsintervall As Integer
    Public Property Besteuerung As Integer
    Public Property BruttoNetto As Integer
    Public Property Farbe As Integer
    Public Property Sachbezug As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property SortId As Integer
    Public Property SVBeitrag As Integer
    Public Property Tariflevel As Integer
    Public Property Bezeichnung As String

    Public Overridable Property FST_Abrechnungsmodelle_Lohnbestandteile As ICollection(Of FST_Abrechnungsmodelle_Lohnbestandteile) = New HashSet(Of FST_Abrechnungsmodelle_Lohnbestandteile)
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property LohnbestandteilZahlungstermine As ICollection(Of LohnbestandteilZahlungstermine) = New HashSet(Of LohnbestandteilZahlungstermine)
    Public Overridable Property ADR_Lohnbestandteile As ICollection(Of ADR_Lohnbestandteile) = New HashSet(Of ADR_Lohnbestandteile)

End Class
