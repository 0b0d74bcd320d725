' Plain data class linking an employee and an employment to a property definition, with a value,
' remark, validity and reminder dates, a Storno flag, assessment and progress figures, and display
' settings.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_Properties

    Public Property MitarbeiterPropertyUID As System.Guid
    Public Property MitarbeiterUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property PropertyUID As System.Guid
    Public Property Wert As String
    Public Property Bemerkung As String
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property ErinnerungAm As Nullable(Of Date)
    Public Property Storno As Boolean

    ''' <summary>
    ''' These assessment and display fields are not nullable, so an unset integer reads as 0 and
    ''' cannot be told apart from an entered zero.
    ''' </summary>
    Public Property Kenntnisstand As String
    Public Property Bewertung As Integer
    Public Property BewertungText As String
    Public Property Fortschritt As Integer
    Public Property Zielwert As Integer
    Public Property Punkte As Integer

    Public Property Sichtbarkeitslevel As Integer
    Public Property AnzeigenIn As Integer

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Properties As FST_Properties
    Public Overridable Property ADR As ADR

End Class
