Imports System.ComponentModel.DataAnnotations.Schema


''' <summary>
''' Weekly working-time arrangement of an employment from GültigAb on, with no end date of its own.
''' The weekday values are Byte, so each holds only whole numbers from 0 to 255. Wochenstunden and
''' Monatsstunden are Single and allow fractions such as 38.5. Nothing here ties AnzahlWochentage to
''' the weekday values or Wochenstunden to their sum.
''' </summary>
Public Class ADR_Arbeitsregelungen

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zu Beschäftigung
    ''' </summary>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)> _
    Public Property RegelungUID() As System.Guid


    ''' <summary>
    ''' Beschäftigungsschlüssel
    ''' </summary>
    Public Property BeschäftigungUID() As System.Guid

    ''' <summary>
    ''' Gültigkeitsbeginn
    ''' </summary>
    Public Property GültigAb() As Date


    ''' <summary>
    ''' Anzahl Wochentage
    ''' </summary>
    Public Property AnzahlWochentage() As Byte

    ''' <summary>
    ''' Montag
    ''' </summary>
    Public Property Montag() As Byte


    ''' <summary>
    ''' Dienstag
    ''' </summary>
    Public Property Dienstag() As Byte

    ''' <summary>
    ''' Mittwoch
    ''' </summary>
    Public Property Mittwoch() As Byte


    ''' <summary>
    ''' Donnerstag
    ''' </summary>
    Public Property Donnerstag() As Byte


    ''' <summary>
    ''' Freitag
    ''' </summary>
    Public Property Freitag() As Byte


    ''' <summary>
    ''' Samstag
    ''' </summary>
    Public Property Samstag() As Byte

    ''' <summary>
    ''' Sonntag
    ''' </summary>
    Public Property Sonntag() As Byte

    ''' <summary>
    ''' Wochenstunden
    ''' </summary>
    Public Property Wochenstunden() As Single

    ''' <summary>
    ''' Schwelle Wochenstunden
    ''' </summary>
    Public Property WochenstundenGrenze() As Single

    ''' <summary>
    ''' Monatsstunden
    ''' </summary>
    Public Property Monatsstunden() As Single

    ''' <summary>
    ''' Schwelle Monatsstunden
    ''' </summary>
    Public Property MonatsstundenGrenze() As Single


    ''' <summary>
    ''' Verweisnavigation zur Beschäftigung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen

End Class
