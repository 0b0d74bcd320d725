Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' A document or link attached to a task by its creator.
''' </summary>
Public Class TaskDocs

    ''' <summary>
    ''' The caller assigns this key, and the database never generates it.
    ''' </summary>
    <Key>
    <Column("TaskDokumentUID")>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)>
    Public Property TaskDokumentUID As System.Guid

    ''' <summary>
    ''' Discriminator Column
    ''' </summary>
    <Column("TaskUID")>
    <Required>
    Public Property TaskUID As Guid

    ''' <summary>
    ''' Discriminator Column
    ''' Der Ersteller
    ''' </summary>
    <Column("ErstellerUID")>
    <Required>
    Public Property ErstellerUID As Guid

    ''' <summary>
    ''' wenn die URL in das Dokumenten-Management-System übernommen wird
    ''' </summary>
    <Column("DokumentUID")>
    Public Property DokumentUID As System.Nullable(Of System.Guid)


    ''' <summary>
    ''' Eigenes Type-Set für Task-Docs
    ''' </summary>
    <Column("Typ")>
    <Required>
    Public Property Typ As Integer

    ''' <summary>
    ''' Titel
    ''' </summary>
    <Column("Titel")>
    <StringLength(512)>
    Public Property Titel As String

    ''' <summary>
    ''' die Url ist immer gesetzt
    ''' </summary>
    <Column("URL")>
    <StringLength(4000)>
    Public Property URL As String

    ''' <summary>
    ''' Erstellt
    ''' </summary>
    <Column("Erstellt", TypeName:="datetime2")>
    <Required>
    Public Property Erstellt As Date

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    ''' <summary>
    ''' Stays empty while DokumentUID is null, that is until the URL is taken over into the document
    ''' management system.
    ''' </summary>
    Public Overridable Property Dokumente As Dokumente
    Public Overridable Property Tasks As Tasks

End Class
