' Repository for mail signatures. Apart from the change members, all reading goes through one
' IQuery(Of MailSignature), so filtering is decided by the query the caller passes.
Imports Models.Common
Imports Models.Repositories

Namespace MailSignatures

    ''' <summary>
    ''' A repository to manage mail signatures.
    ''' </summary>
    Public Interface IMailSignaturesRepository

        Sub Add(entry As MailSignature)
        Sub Delete(entry As MailSignature)
        Sub MarkAsChanged(entry As MailSignature)

        Sub ClearChanges()
        Sub SaveChanges()

        Function GetMailSignatures(query As IQuery(Of MailSignature)) As IEnumerable(Of MailSignature)

    End Interface

End Namespace
