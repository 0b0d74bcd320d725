' Holds one record with a Guid and an Integer identifier, text labels, time bounds, a pause and a
' Storno flag, and links it to three collections of related records. The constructor starts each
' collection as an empty HashSet, so a new instance can take items at once.
Imports System.ComponentModel.DataAnnotations

Public Class FST_Schichten

    Sub New()
        Me.FST_SchichtenZuordnungen = New HashSet(Of FST_SchichtenZuordnungen)
        Me.Standardbedarfe = New HashSet(Of Standardbedarfe)
        Me.Pläne = New HashSet(Of Pläne)


    End Sub

    Public Property SchichtUID As Guid
    Public Property SchichtId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    ''' <summary>
    ''' Von, Bis and Pause are Nullable, and each may be Nothing independently of the others.
    ''' </summary>
    Public Property Von As Nullable(Of TimeSpan)
    Public Property Bis As Nullable(Of TimeSpan)
    Public Property Pause As Nullable(Of Double)
    Public Property Storno As Boolean
    Public Property Farbe As Integer

    Public Overridable Property FST_SchichtenZuordnungen As ICollection(Of FST_SchichtenZuordnungen)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property Pläne As ICollection(Of Pläne)


End Class
