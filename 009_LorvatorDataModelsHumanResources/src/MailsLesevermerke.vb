Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Lesevermerke zu Mails
''' </summary>
Public Class MailsLesevermerke

    ''' <summary>
    ''' LesevermerkUID
    ''' </summary>
    Public Property LesevermerkUID As System.Guid

    ''' <summary>
    ''' Fremdschlüssel MailUID
    ''' </summary>
    Public Property MailUID As System.Guid

    ''' <summary>
    ''' Fremdschlüssel BeschäftigungUID
    ''' </summary>
    Public Property BeschäftigungUID As System.Guid

    ''' <summary>
    ''' Gelesen Am
    ''' </summary>
    Public Property GelesenAm As System.DateTime

    ''' <summary>
    ''' Mitarbeiter Beziehung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    ''' <summary>
    ''' Mail Beziehung
    ''' </summary>
    Public Overridable Property Mails As Mails

End Class
