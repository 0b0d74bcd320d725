' Describes a country with codes, dialling prefix, sort order and a Storno flag, plus holiday and
' symbol references.
Imports System
Imports System.Collections.Generic

Public Class Länder
    Public Sub New()
        ' FST_Feiertage starts as an empty HashSet, so holidays can be added without a null check.
        Me.FST_Feiertage = New HashSet(Of FST_Feiertage)
    End Sub

    Public Property LandID As Integer
    Public Property Bezeichnung As String
    Public Property LandUID As System.Guid
    Public Property FlaggenSymbolUID As Nullable(Of System.Guid)
    Public Property Kürzel As String
    Public Property KürzelInternational As String
    Public Property Country As String
    Public Property Vorwahl As String
    Public Property SortId As Integer
    Public Property Storno As Boolean

    Public Overridable Property FST_Feiertage As ICollection(Of FST_Feiertage)
    ''' <summary>
    ''' Länder1 and Länder2 both reference another Länder.
    ''' </summary>
    Public Overridable Property Länder1 As Länder
    Public Overridable Property Länder2 As Länder
    Public Overridable Property Symbole As Symbole

End Class
