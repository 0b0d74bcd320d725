Imports Models.Mails
Imports ViewModels.Services

Namespace Mails
''' <summary>
''' Writes a mail and sends it through the outbox client the program hands in, over the chosen
''' mail server.
''' </summary>
Public Class SendMailViewModel
    Inherits AutoSaveViewModelBase

    Private ReadOnly _commands As IMailsCommandsFactory

    Public Sub New(Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
        SetServices(services)
        _commands = commands
    End Sub

    Public Property Server As MailServer
    Public Property Receivers As String
    Public Property Subject As String
    Public Property Body As String

    Public ReadOnly Property CanSend As Boolean
        Get
            Return Server IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Receivers) AndAlso _commands?.GetOutboxClient() IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Receivers are separated by semicolons or commas. Returns whether the mail went out.
    ''' </summary>
    Public Async Function SendAsync() As Task(Of Boolean)
        If Not CanSend Then Return False
        Dim mail As New MailBase With {.Id = Guid.NewGuid(), .Subject = Subject, .Body = Body, .[Date] = Date.Now,
            .Receivers = Receivers.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim()).ToList()}
        Try
            BusyOperations += 1
            Return Await Task.Factory.StartNew(Function() _commands.GetOutboxClient().SendMail(mail, Server))
        Catch ex As Exception
            HandleException(ex)
            Return False
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
