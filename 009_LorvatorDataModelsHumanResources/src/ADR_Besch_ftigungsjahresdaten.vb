Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Beschäftigungsjahresdaten

    ''' <summary>
    ''' BeschäftigungUID alone is the key, so Jahr is not part of it and each employment holds a
    ''' single row of year figures.
    ''' </summary>
    <Key>
    <Required>
    Public Property BeschäftigungUID As Guid
    Public Property Jahr As Integer
    Public Property AnzahlUrlaubstage As Double
    Public Property Resturlaub As Double
    Public Property Verfallen As Double
    Public Property StundenProUrlaubstag As Double
    Public Property UrlaubsAusgleich As Double
    Public Property UrlaubsTyp As Integer
    Public Property VollerMonatAbTage As Integer
    Public Property Genommen As Integer
    Public Property StundenPauschal As Single
    Public Property ZusätzlicherUrlaubAlter1 As Single
    Public Property ZusätzlicherUrlaubAlter2 As Single
    Public Property ZusätzlicherUrlaubGdB As Single

    'Navigation
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
