' Assigns a rights function to an employment for an optional Start–Ende window, with five integer,
' five string and five double option slots whose meaning the class itself does not define.
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class ADR_RechteFunktionen
    Public Property MitarbeiterRechteFunktionenUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property RechteFunktionenUID As System.Guid
    ''' <summary>
    ''' Either bound may be Nothing, which leaves that side of the window unset.
    ''' </summary>
    Public Property Start As Nullable(Of System.DateTime)
    Public Property Ende As Nullable(Of System.DateTime)
    ''' <summary>
    ''' When unset, the Integer and Double slots default to zero and the String slots default to
    ''' Nothing.
    ''' </summary>
    Public Property IntOption01 As Integer
    Public Property IntOption02 As Integer
    Public Property IntOption03 As Integer
    Public Property IntOption04 As Integer
    Public Property IntOption05 As Integer
    Public Property StrOption01 As String
    Public Property StrOption02 As String
    Public Property StrOption03 As String
    Public Property StrOption04 As String
    Public Property StrOption05 As String
    Public Property DblOption01 As Double
    Public Property DblOption02 As Double
    Public Property DblOption03 As Double
    Public Property DblOption04 As Double
    Public Property DblOption05 As Double

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_RechteFunktionen As FST_RechteFunktionen
End Class
