' Groups the attachment, category, group and employment repositories used by document code into
' one unit of work derived from IRepository.
Imports Models.Repositories
Imports Models.EmployeePortal

Namespace Documents

Public Interface IDocumentsUnitOfWork
    Inherits IRepository

    ReadOnly Property Attachments() As IAttachmentsRepository
    ReadOnly Property Categorys() As Common.ICategoriesRepository
    ReadOnly Property Groups() As Common.IGroupsRepository
    ReadOnly Property DocumentsEmployments() As IEmploymentsRepository
End Interface

End Namespace
