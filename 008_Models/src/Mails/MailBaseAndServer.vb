' Defines mail data models: server connection settings, a folder's entry-id pair, and a mail whose
' IsRead and AdditionalData changes are reported through an event. MailBase inherits
' MailChangedNotifier. Those two setters call OnMailChanged only when the value actually differs.
' The caller's member name is captured automatically, and NotifyMailChangedEventArgs maps that
' name to a ChangableMailProperty. All other MailBase properties are plain auto-properties and
' raise nothing when set.
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Documents.IO

Namespace Mails

    Public Class MailServer
        Public Property Id As Guid
        Public Property Titel As String
        Public Property SortId As Integer
        Public Property Color As Integer
        Public Property InboxSystem As MailInboxSystems
        Public Property InboxServer As String
        Public Property InboxPort As Integer
        Public Property InboxUseSSL As Boolean
        Public Property OutboxSystem As MailOutboxSystems
        Public Property OutboxServer As String
        Public Property OutboxPort As Integer
        Public Property OutboxUseSSl As Boolean
        Public Property Username As String
        Public Property Password As String
    End Class

    Public Class MAPIFolder

        Public Property Name As String
        Public Property InboxEntryId As String
        Public Property OutboxEntryId As String
        Public Property Id As Guid
    End Class

    Public Class MailBase
        Inherits MailChangedNotifier

        Public Property Id As Guid
        Public Property ParentId As Guid?
        Public Property Sender As String
        Public Property Receivers As IEnumerable(Of String)
        Public Property CarbonCopy As IEnumerable(Of String)
        Public Property BlindCarbonCopy As IEnumerable(Of String)
        Public Property Direction As MailDirections
        Public Property Subject As String
        Public Property HTMLBody As String
        Public Property Body As String
        Public Property [Date] As Date
        Public Property HasAttachments As Boolean
        Public Property ReceivedFromServerId As Guid?
        Public Property MailIdentifier As Object
        Public Property Source As MailSources

        Public Property IsRead As Boolean
            Set(value As Boolean)
                ' Comparing first means that setting the same value again raises no MailChanged
                ' event.
                If _isRead <> value Then
                    _isRead = value
                    ' Called without a name, so CallerMemberName supplies "IsRead" and the event
                    ' args resolve it to ChangableMailProperty.IsRead.
                    OnMailChanged(Me)
                End If
            End Set
            Get
                Return _isRead
            End Get
        End Property
        Private _isRead As Boolean

        Public Property AdditionalData As String
            Get
                Return _additionalData
            End Get
            Set(value As String)
                ' Shared String.Equals treats two Nothing values as equal, so assigning Nothing
                ' over Nothing raises nothing, while changing Nothing to "x" does raise.
                If Not String.Equals(_additionalData, value) Then
                    _additionalData = value
                    OnMailChanged(Me)
                End If
            End Set
        End Property
        Private _additionalData As String

        ''' <summary>
        ''' Leaves every property at its default.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Prepares an outgoing mail: it gets a fresh Id and is stamped with the current local
        ''' time.
        ''' </summary>
        Sub New(receivers As IEnumerable(Of String), subject As String, htmlBody As String)
            Id = Guid.NewGuid()
            Me.Sender = Sender
            Me.Receivers = receivers
            Me.Subject = subject
            Me.HTMLBody = htmlBody
            Direction = MailDirections.Outgoing
            [Date] = [Date].Now
        End Sub

        Public Overrides Function ToString() As String
            Return Subject
        End Function
    End Class


    Public Class NotifyMailChangedEventArgs
        Inherits EventArgs

        Sub New(mail As MailBase, propertyName As String)
            Me.Mail = mail
            Me.ChangedProperty = ParseChangableProperty(propertyName)
        End Sub

        ''' <summary>
        ''' Matches the exact, case-sensitive member name. Any other name yields Unknown, so a newly
        ''' notifying property must be added here to be recognized.
        ''' </summary>
        Private Function ParseChangableProperty(propertyName As String) As ChangableMailProperty
            Select Case propertyName
                Case "IsRead"
                    Return ChangableMailProperty.IsRead
                Case "AdditionalData"
                    Return ChangableMailProperty.AdditionalData
                Case Else
                    Return ChangableMailProperty.Unknown
            End Select
        End Function

        Public Property Mail As MailBase
        Public Property ChangedProperty As ChangableMailProperty
    End Class

    Public Class MailChangedNotifier
        Implements INotifyMailChanged

        ''' <summary>
        ''' Raised with the notifier itself as sender, while the changed mail travels in the event
        ''' args.
        ''' </summary>
        Public Event MailChanged(sender As Object, e As NotifyMailChangedEventArgs) Implements INotifyMailChanged.MailChanged

        Protected Sub OnMailChanged(mail As MailBase, <CallerMemberName> Optional propertyName As String = Nothing)
            ' Skips raising when either argument is Nothing, which happens only if a caller passes
            ' it explicitly.
            If propertyName IsNot Nothing AndAlso mail IsNot Nothing Then
                RaiseEvent MailChanged(Me, New NotifyMailChangedEventArgs(mail, propertyName))
            End If
        End Sub

    End Class

End Namespace
