Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' One denomination count for one Nebenkasse at a given date and time. The counted units are held
''' in TagesstückelungEinheiten.
''' </summary>
Public Class Tagesstückelungen

    ''' <summary>
    ''' The database does not generate this key, so assign a new Guid before insert.
    ''' </summary>
    <Key>
    <Column("StückelungUID")>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)>
    Public Property StückelungUID As Guid


    ''' <summary>
    ''' Discriminator Column
    ''' Die Einheit die gezählt wurde, z.B. ein Konto
    ''' </summary>
    <Column("NebenkasseUID")>
    <Required>
    Public Property NebenkasseUID As System.Guid

    ''' <summary>
    ''' Datum und Uhrzeit der Zählung
    ''' </summary>
    <Column("Datum")>
    <Required>
    Public Property Datum As Date

    ''' <summary>
    ''' Beschäftigung
    ''' </summary>
    <Column("BeschäftigungUID")>
    Public Property BeschäftigungUID As System.Nullable(Of System.Guid)

    Public Overridable Property Nebenkassen As Nebenkassen

    Public Overridable Property TagesstückelungEinheiten As ICollection(Of TagesstückelungEinheiten) = New HashSet(Of TagesstückelungEinheiten)
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen


End Class
