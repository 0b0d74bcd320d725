' Describes one language record with keys, display text, a sort position and a colour, and links
' it to a symbol and to collections of properties and country languages.
Imports System
Imports System.Collections
Imports System.Collections.Generic

Public Class Sprachen

    Public Sub New()
        ' Both collections start as empty HashSets, so items can be added without a null check.
        Me.FST_Properties = New HashSet(Of FST_Properties)()
        Me.Landessprachen = New HashSet(Of Landessprachen)()
    End Sub

    Public Property SpracheUID As Guid
    ''' <summary>
    ''' Nullable, so a language can exist without a symbol key.
    ''' </summary>
    Public Property SymbolUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Overridable Property FST_Properties As ICollection(Of FST_Properties)
    Public Overridable Property Landessprachen As ICollection(Of Landessprachen)
    Public Overridable Property Symbole As Symbole

End Class
