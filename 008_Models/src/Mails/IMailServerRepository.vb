' Repository for mail servers. It looks servers up by employment, by one id, by a set of ids, by
' inbox string, or lists all of them.
Namespace Mails
    Public Interface IMailServerRepository

        Sub Add(server As MailServer)
        Sub Delete(server As MailServer)
        Sub MarkAsChanged(server As MailServer)

        Sub SaveChanges()
        Sub ClearChanges()

        ''' <summary>
        ''' Returns a list even though the name is singular, so one employment can yield several
        ''' servers.
        ''' </summary>
        Function GetEmploymentMailServer(employmentId As Guid) As IList(Of MailServer)
        Function GetMailServers() As IList(Of MailServer)
        Function GetMailServers(ids As IEnumerable(Of Guid)) As IList(Of MailServer)
        Function GetMailServer(id As Guid) As MailServer
        Function GetMailServerByInbox(inbox As String) As MailServer

    End Interface
End Namespace
