' Buffers quick messages in memory and, on save, turns each one into a Nachrichten row plus one
' Nachrichtenempfänger row that shares its NachrichtUID. Add collects messages, ClearChanges
' discards them, and SaveChanges stages the rows into a caller-supplied context. Saving does not
' empty the buffer, so a second SaveChanges without ClearChanges stages the same messages again.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports DynamicInterfaceProxy
Imports Lorvator.DataModels.HumanResources
Imports HumanResources
Imports Models
Imports Models.Messages

Namespace Messages
Public Class QuickMessagesRepository
    Implements IQuickMessagesRepository

#Region "Private Fields"
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' A set, so a message equal to one already buffered (by QuickMessage's equality) is kept only
    ''' once.
    ''' </summary>
    Private _added As HashSet(Of QuickMessage) = New HashSet(Of QuickMessage)
#End Region

#Region "Construction and Initialization"
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub
#End Region

#Region "Public Methods"
    Public Sub Add(message As QuickMessage) Implements Models.BaseRepository(Of QuickMessage).Add, Models.Messages.IQuickMessagesRepository.Add
        ' Nothing is ignored silently instead of raising an error.
        If message Is Nothing Then Return
        _added.Add(message)
    End Sub

    Public Sub ClearChanges() Implements Models.Messages.IQuickMessagesRepository.ClearChanges
        _added.Clear()
    End Sub

    ''' <summary>
    ''' Only adds rows to the context's sets; the caller must commit the context and then call
    ''' ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        SaveAdded(context)
    End Sub
#End Region

#Region "Private Methods"
    Private Sub SaveAdded(context As Entities)
        Dim newMessages = New List(Of Nachrichten)
        Dim recipients = New List(Of Nachrichtenempfänger)

        For Each m In _added
            ' Erstellt and Start each read Date.Now separately, so they can differ by a tick; only
            ' ids, title and text come from the message, and every other display field is fixed.
            Dim Message = New Nachrichten With {
             .Aktiv = True,
             .Erstellt = Date.Now,
             .ErstelltUID = m.CreatorUserId,
             .Hintergrundfarbe = -1,
             .NachrichtUID = m.MessageId,
             .Notify = 2,
             .Start = Date.Now,
             .Text = m.Text,
             .TextFarbe = 0,
             .Titel = m.Title,
             .TextFontName = "Tahoma",
             .TextFontSize = 8.5,
             .TitelFarbe = -1,
             .TitelFontName = "Tahoma",
             .TitelFontSize = 8.5,
             .Typ = 1
         }

            Dim MessageRecipient = New Nachrichtenempfänger With {
             .AbsenderBenutzerUID = m.CreatorUserId,
             .AbsenderBeschäftigungUID = m.CreatorEmploymentId,
             .AbsenderIstBenutzer = Not m.CreatorEmploymentId.HasValue,
             .AnzeigeDienstag = True,
             .AnzeigeAnzahl = 1,
             .AnzeigeDonnerstag = True,
             .AnzeigeErsterImBetrieb = True,
             .AnzeigeFreitag = True,
             .AnzeigeGeht = 1,
             .AnzeigeKommt = 1,
             .AnzeigeMittwoch = True,
             .AnzeigeMontag = True,
             .AnzeigeSamstag = True,
             .AnzeigeSonntag = True,
             .EmpfängerBeschäftigungUID = m.EmploymentId,
             .NachrichtUID = Message.NachrichtUID,
             .NachrichtenempfängerUID = Guid.NewGuid()
         }

            newMessages.Add(Message)
            recipients.Add(MessageRecipient)
        Next

        ' Each list goes into its set in a single AddRange call, messages before recipients.
        context.NachrichtenSet.AddRange(newMessages)
        context.NachrichtenempfängerSet.AddRange(recipients)
    End Sub
#End Region

End Class
End Namespace
