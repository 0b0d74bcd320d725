' Maps one day's sales totals to a table: gross and net revenue and performance as money columns,
' plus customer and item counts. The key is assigned by the application, and each row carries a
' required MatchingUID next to a ZeitraumUmsätzeMatching reference and a collection of
' Stundenumsatzsummen rows.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

Public Class Tagesumsatzsummen

    ''' <summary>
    ''' The database generates no value here, so TagesumsatzUID must be set before the row is saved.
    ''' </summary>
    <Key>
    <Column("TagesumsatzUID")>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)>
    Public Property TagesumsatzUID As Guid

    <Column("MatchingUID")>
    <Required>
    Public Property MatchingUID As System.Guid

    <Column("Datum")>
    <Required>
    Public Property Datum As Date

    <Column("BruttoUmsatz", TypeName:="money")>
    <Required>
    Public Property BruttoUmsatz As Decimal

    <Column("BruttoLeistung", TypeName:="money")>
    <Required>
    Public Property BruttoLeistung As Decimal

    <Column("NettoUmsatz", TypeName:="money")>
    <Required>
    Public Property NettoUmsatz As Decimal

    <Column("NettoLeistung", TypeName:="money")>
    <Required>
    Public Property NettoLeistung As Decimal

    <Column("AnzahlKunden")>
    <Required>
    Public Property AnzahlKunden As Integer

    <Column("AnzahlArtikel")>
    <Required>
    Public Property AnzahlArtikel As Integer

    Public Overridable Property ZeitraumUmsätzeMatching As ZeitraumUmsätzeMatching
    Public Overridable Property Stundenumsatzsummen As ICollection(Of Stundenumsatzsummen) = New HashSet(Of Stundenumsatzsummen)

End Class
