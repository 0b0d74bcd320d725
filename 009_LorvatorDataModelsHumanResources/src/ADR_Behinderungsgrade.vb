Imports System.ComponentModel.DataAnnotations.Schema


''' <summary>
''' Disability degree of an employee, linked by MitarbeiterUID rather than by an employment key.
''' Grad is a plain Integer percentage, and nothing here limits it to 0 to 100.
''' </summary>
Public Class ADR_Behinderungsgrade

    ''' <summary>
    ''' Interner Datenbankzuordnungsschlüssel
    ''' </summary>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)> _
    Public Property BehinderungsgradUID() As System.Guid

    ''' <summary>
    ''' Datenbankzuordnungsschlüssel zum Mitarbeiter
    ''' </summary>
    Public Property MitarbeiterUID() As System.Guid

    ''' <summary>
    ''' Gültigkeitsbeginn
    ''' </summary>
    Public Property GültigAb() As Date

    ''' <summary>
    ''' Behinderungsgrad in %
    ''' </summary>
    Public Property Grad() As Integer

    ''' <summary>
    ''' Ausstellungsbehörde
    ''' </summary>
    Public Property Aussteller() As String

    ''' <summary>
    ''' Verweisnavigation zur Adresse
    ''' </summary>
    Public Overridable Property ADR() As ADR

End Class
