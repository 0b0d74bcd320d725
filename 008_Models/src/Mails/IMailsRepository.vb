' Repository for Mail items, with single and bulk add. Mails are read by id, by a set of ids, or
' by a MailLinkTypen value together with the linked object's id.
Imports HumanResourcesEnums

Namespace Mails
    Public Interface IMailsRepository

        Sub Add(mail As Mail)
        Sub AddRange(mails As IEnumerable(Of Mail))
        Sub Delete(mail As Mail)
        Sub MarkAsChanged(mail As Mail)

        Sub SaveChanges()
        Sub ClearChanges()

        Function GetMail(id As Guid) As Mail
        Function GetMails(ids As IEnumerable(Of Guid)) As IList(Of Mail)
        Function GetMails(linkTyp As MailLinkTypen, linkId As Guid) As IList(Of Mail)

    End Interface
End Namespace
