' Repository for locally held MailBase items, with single and bulk add. GetMails works by ids
' alone, while GetServerMails narrows to one server.
Namespace Mails
    Public Interface ILocalMailsRepository

        Sub Add(mail As MailBase)
        Sub AddRange(mails As IEnumerable(Of MailBase))
        Sub Delete(mail As MailBase)
        Sub MarkAsChanged(mail As MailBase)

        Sub SaveChanges()
        Sub ClearChanges()

        Function GetMails(ids As IEnumerable(Of Guid)) As IList(Of MailBase)

        ''' <summary>
        ''' A call with only serverId binds here, with searchText set to Nothing. Passing ids picks
        ''' the other overload.
        ''' </summary>
        Function GetServerMails(serverId As Guid, Optional searchText As String = Nothing) As IList(Of MailBase)
        Function GetServerMails(serverId As Guid, ids As IEnumerable(Of Guid)) As IList(Of MailBase)

    End Interface
End Namespace
