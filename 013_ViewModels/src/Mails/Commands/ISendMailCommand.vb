' Sends a mail from optional send data and returns the resulting mail.
Imports Models.Mails

Namespace Mails.Commands
	Public Interface ISendMailCommand

        Function SendMail(Optional data As SendMailData = Nothing) As MailBase

    End Interface
End Namespace
