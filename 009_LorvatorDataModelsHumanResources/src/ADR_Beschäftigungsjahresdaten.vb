Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Beschäftigungsjahresdaten

    ''' <summary>
    ''' The key is the employment with the year, so each employment holds one row of year figures
    ''' per year.
    ''' </summary>
    <Key, Column(Order:=0)>
    <Required>
    Public Property BeschäftigungUID As Guid
    <Key, Column(Order:=1)>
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
