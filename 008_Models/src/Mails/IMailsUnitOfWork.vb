' Mail unit of work. It inherits IRepository and groups the local mail, mail, server and
' employment-server assignment repositories.
Namespace Mails
    Public Interface IMailsUnitOfWork
        Inherits IRepository

        ReadOnly Property LocalMails() As ILocalMailsRepository
        ReadOnly Property Mails() As IMailsRepository
        ReadOnly Property Server() As IMailServerRepository
        ReadOnly Property Assignments() As IEmploymentMailServerAssignment
    End Interface
End Namespace
