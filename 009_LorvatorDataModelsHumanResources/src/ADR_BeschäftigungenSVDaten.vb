' Entity class for a dated record of an employment's Personengruppe, Beitragsgruppe, Krankenkasse
' and Tätigkeitsschlüssel. It is keyed by its own Guid and refers to the employment through
' BeschäftigungUID.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_BeschäftigungenSVDaten

    ''' <summary>
    ''' Starts the navigation as an empty HashSet so it is never Nothing on a new object.
    ''' </summary>
    Public Sub New()
        ADR_Beschäftigungen = New HashSet(Of ADR_Beschäftigungen)
    End Sub

    <Key>
    <Required>
    Public Property SVUID As Guid
    Public Property BeschäftigungUID As Guid

    <Required>
    Public Property GültigAb As DateTime

    Public Property Personengruppe As Integer?
    Public Property Beitragsgruppe As String
    Public Property KrankenkasseBetriebsnummer As String
    Public Property Krankenkasse As String
    Public Property Tätigkeitsschlüssel As String

    ''' <summary>
    ''' Required on Boolean cannot fail, because False is a value.
    ''' </summary>
    <Required>
    Public Property Mehrfachbeschäftigt As Boolean
    <Required>
    Public Property RVAufstockung As Boolean

    'Navigation
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen)

End Class
