' Maps a tag table whose rows point to other rows of the same table. Nullable Guid columns hold
' group and cross-tenant links. Two pairs of self-referencing navigation properties each combine a
' collection with a single Tags reference, and every row also has a collection of TaskTags.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations

Public Class Tags

    ''' <summary>
    ''' The database generates no value here, so TagUID must be set before saving.
    ''' </summary>
    <Key>
    <Column("TagUID")>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)>
    Public Property TagUID As Guid

    <Column("Bezeichnung")>
    <StringLength(256)>
    Public Property Bezeichnung As String

    <Column("Titel")>
    <StringLength(256)>
    Public Property Titel As String

    <Column("SortId")>
    Public Property SortId As Integer

    <Column("Farbe")>
    Public Property Farbe As Integer

    <Column("Storno")>
    <Required>
    Public Property Storno As Boolean

    ''' <summary>
    ''' Strukturierung der Tags in Gruppen
    ''' </summary>
    <Column("ParentTagUID")>
    Public Property ParentTagUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Verknüpfung von Tags zwischen Mandanten
    ''' </summary>
    <Column("StammTagUID")>
    Public Property StammTagUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Collections start as empty HashSets, so a new tag never holds Nothing here.
    ''' </summary>
    Public Overridable Property Tags1 As ICollection(Of Tags) = New HashSet(Of Tags)
    Public Overridable Property Tags2 As Tags

    Public Overridable Property Tags11 As ICollection(Of Tags) = New HashSet(Of Tags)
    Public Overridable Property Tags3 As Tags

    Public Overridable Property TaskTags As ICollection(Of TaskTags) = New HashSet(Of TaskTags)

End Class
