' Holds one component entry of a payroll component stack. It carries optional amount and cost
' figures, integer-coded tax, social-insurance and wage-type settings, one integer per calendar
' month, and a validity range. The Guid properties StapelUID, KategorieUID and GruppeUID sit
' alongside the reference properties LohnbestandteilStapel, Kategorien and Gruppen.
Imports System

Public Class LohnbestandteilStapelBestandteile
    Public Property BestandteilUID As System.Guid
    Public Property StapelUID As System.Guid
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Anzahl As Integer
    Public Property AnzahlTyp As Integer
    ''' <summary>
    ''' Betrag, Faktor and both cost fields are Nullable(Of Decimal), so each can stay unset
    ''' independently, unlike the plain Integer Anzahl.
    ''' </summary>
    Public Property Betrag As Nullable(Of Decimal)
    Public Property Faktor As Nullable(Of Decimal)
    Public Property KostenJeAnzahl As Nullable(Of Decimal)
    Public Property KostenPauschal As Nullable(Of Decimal)
    Public Property Sachbezug As Integer
    Public Property Bezugsart As Integer
    Public Property Steuerpflicht As Integer
    Public Property SVBeitrag As Integer
    Public Property Lohnartenschlüssel As Integer
    Public Property Tariflevel As Integer
    ''' <summary>
    ''' The twelve month properties run from January to December; this class does not restrict their
    ''' values.
    ''' </summary>
    Public Property ImJanuar As Integer
    Public Property ImFebruar As Integer
    Public Property ImMärz As Integer
    Public Property ImApril As Integer
    Public Property ImMai As Integer
    Public Property ImJuni As Integer
    Public Property ImJuli As Integer
    Public Property ImAugust As Integer
    Public Property ImSeptember As Integer
    Public Property ImOktober As Integer
    Public Property ImNovember As Integer
    Public Property ImDezember As Integer
    ''' <summary>
    ''' GültigVon is required while GültigBis is nullable, so an entry can have a start without an
    ''' end.
    ''' </summary>
    Public Property GültigVon As System.DateTime
    Public Property GültigBis As Nullable(Of Date)
    Public Property Bezeichung As String
    Public Property Notiz As String

    Public Overridable Property LohnbestandteilStapel As LohnbestandteilStapel
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien


End Class
