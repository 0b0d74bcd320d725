Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Mail
''' </summary>
Public Class Mails

    ''' <summary>
    ''' Both collections start empty rather than Nothing, so a mail built in code can take replies
    ''' and read receipts before it is saved. Loops over them then run zero times.
    ''' </summary>
    Public Sub New()
        ' Mails1 is the other side of Mails2 and ParentUID. Mails has no Equals override, so this
        ' set compares by reference: adding the same instance twice keeps one entry, but two
        ' instances with the same MailUID both stay.
        Mails1 = New HashSet(Of Mails)
        ' Each receipt ties this mail to one employment through MailUID and BeschäftigungUID.
        ' MailsLesevermerke also compares by reference, so two receipts for the same pair stay as
        ' separate entries.
        Me.MailsLesevermerke = New HashSet(Of MailsLesevermerke)
    End Sub

    ''' <summary>
    ''' Mail Uid
    ''' </summary>
    Public Property MailUID As System.Guid

    ''' <summary>
    ''' Parent Mail Uid
    ''' </summary>
    Public Property ParentUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Kategorie Uid
    ''' </summary>
    Public Property KategorieUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Gruppe Uid
    ''' </summary>
    Public Property GruppeUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Ersteller Uid
    ''' </summary>
    Public Property ErstellerUID As System.Guid

    ''' <summary>
    ''' Object Uid
    ''' </summary>
    Public Property LinkUID As System.Guid

    ''' <summary>
    ''' Linked ObjectTyp
    ''' </summary>
    Public Property LinkTyp As Integer

    ''' <summary>
    ''' Richtung 1=Incoming 2=Outgoing  4=Sent
    ''' </summary>
    Public Property Richtung As Integer

    ''' <summary>
    ''' Absender
    ''' </summary>
    Public Property Absender As String

    ''' <summary>
    ''' Empfänger
    ''' </summary>
    Public Property Empfänger As String

    ''' <summary>
    ''' CC
    ''' </summary>
    Public Property CC As String

    ''' <summary>
    ''' BCC
    ''' </summary>
    Public Property BCC As String

    ''' <summary>
    ''' Betreff
    ''' </summary>
    Public Property Betreff As String

    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property Text As String

    ''' <summary>
    ''' Signatur
    ''' </summary>
    Public Property Signatur As String

    ''' <summary>
    ''' Erstellt am
    ''' </summary>
    Public Property ErstelltAm As System.DateTime

    ''' <summary>
    ''' Sichtbarkeitslevel
    ''' </summary>
    Public Property Sichtbarkeitslevel As Integer

    ''' <summary>
    ''' Storno
    ''' </summary>
    Public Property Storno As Boolean

    ''' <summary>
    ''' Titel
    ''' </summary>
    Public Property Titel As String

    ''' <summary>
    ''' Notiz
    ''' </summary>
    Public Property Notiz As String

    ''' <summary>
    ''' Status: 0=Unread 1=Read
    ''' </summary>
    Public Property Status As Integer


    ''' <summary>
    ''' Mitarbeiter Beziehung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    ''' <summary>
    ''' Gruppetyp Beziehung
    ''' </summary>
    Public Overridable Property Gruppen As Gruppen


    ''' <summary>
    ''' Kategorie Beziehung
    ''' </summary>
    Public Overridable Property Kategorien As Kategorien


    ''' <summary>
    ''' Untergeordnete Mails
    ''' </summary>
    Public Overridable Property Mails1 As ICollection(Of Mails)

    ''' <summary>
    ''' Parent mail
    ''' </summary>
    Public Overridable Property Mails2 As Mails

    ''' <summary>
    ''' Lesevermerke Beziehung
    ''' </summary>
    Public Overridable Property MailsLesevermerke As ICollection(Of MailsLesevermerke)


End Class
