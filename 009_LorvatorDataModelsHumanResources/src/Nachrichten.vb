Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Staff notice with its styling and dates. Start is always set, while Fällig, Ablauf, LinkTyp,
''' Hintergrundfarbe, Erstellt and Geändert may be Nothing, so read them through HasValue before
''' use.
''' </summary>
Public Class Nachrichten

    ''' <summary>
    ''' Both collections start empty rather than Nothing, so a notice built in code can take
    ''' recipients and read receipts before it is saved, and loops over a fresh notice run zero
    ''' times.
    ''' </summary>
    Public Sub New()
        ' A HashSet ignores an entry it already holds by Equals, so adding the same recipient
        ' instance twice keeps one entry.
        Me.Nachrichtenempfänger = New HashSet(Of Nachrichtenempfänger)
        ' Read receipts follow the same rule: the same instance is kept once, and distinct
        ' instances are all kept.
        Me.NachrichtenLesevermerke = New HashSet(Of NachrichtenLesevermerke)
    End Sub

    ''' <summary>
    ''' ID: Nachrichtentabelle
    ''' </summary>
    Public Property NachrichtUID As System.Guid

    ''' <summary>
    ''' ID: OriginalNachrichtUID
    ''' </summary>
    Public Property OriginalNachrichtUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Aktiv
    ''' </summary>
    Public Property Aktiv As Boolean

    ''' <summary>
    ''' Titel
    ''' </summary>
    Public Property Titel As String

    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property Text As String

    ''' <summary>
    ''' Typ: 1=Information 2=Aktuell 4=Update/Release
    ''' </summary>
    Public Property Typ As Integer

    ''' <summary>
    ''' LinkFolder
    ''' </summary>
    Public Property LinkFolder As String

    ''' <summary>
    ''' LinkFile
    ''' </summary>
    Public Property LinkFile As String

    ''' <summary>
    ''' LinkTyp: 1=Window 2=Event 4=Skill 
    ''' </summary>
    Public Property LinkTyp As System.Nullable(Of Integer)

    ''' <summary>
    ''' Start datum
    ''' </summary>
    Public Property Start As System.DateTime

    ''' <summary>
    ''' Fällig
    ''' </summary>
    Public Property Fällig As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Abg datum
    ''' </summary>
    Public Property Ablauf As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Wichtigkeit 0-Minimum 5-Medium 10-Maximum
    ''' </summary>
    Public Property Wichtigkeit As Integer

    ''' <summary>
    ''' Notify
    ''' </summary>
    Public Property Notify As Integer

    ''' <summary>
    ''' ErledigungNotwendig
    ''' </summary>
    Public Property ErledigungNotwendig As Boolean

    ''' <summary>
    ''' TitelFarbe
    ''' </summary>
    Public Property TitelFarbe As Integer

    ''' <summary>
    ''' TitelFontSize
    ''' </summary>
    Public Property TitelFontSize As Double

    ''' <summary>
    ''' TitelFontName
    ''' </summary>
    Public Property TitelFontName As String

    ''' <summary>
    ''' TextFarbe
    ''' </summary>
    Public Property TextFarbe As Integer

    ''' <summary>
    ''' TextFontSize
    ''' </summary>
    Public Property TextFontSize As Double

    ''' <summary>
    ''' TextFontName
    ''' </summary>
    Public Property TextFontName As String

    ''' <summary>
    ''' Hintergrundfarbe
    ''' </summary>
    Public Property Hintergrundfarbe As Integer?

    ''' <summary>
    ''' Erstellt
    ''' </summary>
    Public Property Erstellt As System.Nullable(Of System.DateTime)

    ''' <summary>
    ''' Erstellt UID
    ''' </summary>
    Public Property ErstelltUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' Geändert am
    ''' </summary>
    Public Property Geändert As Nullable(Of DateTime)

    ''' <summary>
    ''' Geändert UID
    ''' </summary>
    Public Property GeändertUID As Nullable(Of Guid)


    ''' <summary>
    ''' Empfänger Beziehung
    ''' </summary>
    Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger)

    ''' <summary>
    ''' Lesevermerke Beziehung
    ''' </summary>
    Public Overridable Property NachrichtenLesevermerke As ICollection(Of NachrichtenLesevermerke)

End Class
