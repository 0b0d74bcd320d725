Imports HumanResourcesEnums
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' One step of a task, worked by one Bearbeiter. All date columns use datetime2, which covers the
''' whole DateTime range and keeps sub-millisecond precision, so values such as DateTime.MinValue
''' save without a range error. Dauer counts seconds, so an action of 1 h 15 min holds 4500. Step is
''' bracketed because it is a Visual Basic keyword.
''' </summary>
Public Class TaskActions

    ''' <summary>
    ''' The caller assigns this key, so a new action needs a fresh Guid before insert.
    ''' </summary>
    <Key>
    <Column("TaskActionUID")>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)>
    Public Property TaskActionUID As System.Guid

    ''' <summary>
    ''' Discriminator Column
    ''' </summary>
    <Column("TaskUID")>
    <Required>
    Public Property TaskUID As Guid

    ''' <summary>
    ''' Discriminator Column
    ''' Der Bearbeiter
    ''' </summary>
    <Column("BearbeiterUID")>
    <Required>
    Public Property BearbeiterUID As Guid


    ''' <summary>
    ''' Strukturierung von Actions in Gruppen
    ''' Eigenes Type-Set für Task-Actions
    ''' </summary>
    <Column("TypeUID")>
    Public Property TypeUID As System.Nullable(Of System.Guid)


    ''' <summary>
    ''' Titel
    ''' Wird aus Type-Template übernommen
    ''' </summary>
    <Column("Titel")>
    <StringLength(512)>
    Public Property Titel As String

    ''' <summary>
    ''' Spätestes Ende der Bearbeitung
    ''' </summary>
    <Column("Fälligkeit", TypeName:="datetime2")>
    Public Property Fälligkeit As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Datum und Uhrzeit für Erinnerung
    ''' </summary>
    <Column("Erinnerung", TypeName:="datetime2")>
    Public Property Erinnerung As System.Nullable(Of System.DateTime)


    ''' <summary>
    ''' Wie soll an die Erledigung des Tasks erinnert werden?
    ''' </summary>
    <Column("Erinnerungstyp")>
    Public Property Erinnerungstyp As Integer

    ''' <summary>
    ''' Bearbeitungsbeginn als Datum und Uhrzeit
    ''' </summary>
    <Column("Bearbeitungsbeginn", TypeName:="datetime2")>
    Public Property Bearbeitungsbeginn As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Bearbeitungsende als Datum und Uhrzeit
    ''' </summary>
    <Column("Bearbeitungsende", TypeName:="datetime2")>
    Public Property Bearbeitungsende As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Dauer in Sekunden
    ''' </summary>
    <Column("Dauer", TypeName:="decimal")>
    <Required>
    Public Property Dauer As Decimal

    ''' <summary>
    ''' Status
    ''' </summary>
    <Column("Status")>
    <Required>
    Public Property Status As Integer

    ''' <summary>
    ''' Beschreibung des Aufgabe
    ''' </summary>
    <Column("Text")>
    <StringLength(256)>
    Public Property Text As String

    ''' <summary>
    ''' Eigene Anmerkungen
    ''' </summary>
    <Column("Notiz")>
    Public Property Notiz As String

    ''' <summary>
    ''' kann als Feedback vom Bearbeiter kommen 
    ''' und / oder vom Zuweiser
    ''' </summary>
    <Column("Kommentar")>
    <StringLength(4000)>
    Public Property Kommentar As String

    ''' <summary>
    ''' Laufende Nummer einer Task
    ''' </summary>
    <Column("Step")>
    <Required>
    Public Property [Step] As Integer

    ''' <summary>
    '''Eventueller betroffener Mitarbeiter 
    ''' </summary>
    <Column("BetroffeneBeschäftigung")>
    Public Property BetroffeneBeschäftigung As System.Nullable(Of System.Guid)


    ''' <summary>
    ''' Two navigations point at ADR_Beschäftigungen. No ForeignKey attribute here ties either one
    ''' to a column, so their names do not show which employee each one holds.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Typen As Typen
    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen
    Public Overridable Property Tasks As Tasks

End Class
