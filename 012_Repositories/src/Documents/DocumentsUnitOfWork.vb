' Groups four repositories that share one database context factory behind a single unit-of-work
' interface, exposing each through a read-only property. Saving opens a fresh context, opens its
' connection, writes only the attachments repository's pending changes into it, then clears them.
' Categories, groups and employments are exposed but never saved or cleared here.
Imports Lorvator
Imports Models.Common
Imports Models.Documents
Imports Models.EmployeePortal
Namespace Documents
Public Class DocumentsUnitOfWork 
    Implements IDocumentsUnitOfWork

    Private _attachments As AttachmentsRepository
    Private _categorys As Common.CategoriesRepository
    Private _groups As Common.GroupsRepository
    Private _employments As EmployeePortal.EmploymentsRepository


    ''' <summary>
    ''' Kept so the parameterless SaveChanges can create its own context; each repository also
    ''' receives this same factory.
    ''' </summary>
    Private _contextFactory As Func(Of DataModels.HumanResources.Entities)

    Public ReadOnly Property Attachments As IAttachmentsRepository Implements IDocumentsUnitOfWork.Attachments
        Get
            Return _attachments
        End Get
    End Property

    Public ReadOnly Property Categorys As ICategoriesRepository Implements IDocumentsUnitOfWork.Categorys
        Get
            Return _categorys
        End Get
    End Property


    Public ReadOnly Property Groups As IGroupsRepository Implements IDocumentsUnitOfWork.Groups
        Get
            Return _groups
        End Get
    End Property

    Public ReadOnly Property DocumentsEmployments As IEmploymentsRepository Implements IDocumentsUnitOfWork.DocumentsEmployments
        Get
            Return _employments
        End Get
    End Property

    Sub New(ContextFactory As Func(Of DataModels.HumanResources.Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

        _contextFactory = ContextFactory

        _attachments = New AttachmentsRepository(ContextFactory)
        _categorys = New Common.CategoriesRepository(ContextFactory)
        _groups = New Common.GroupsRepository(ContextFactory)
        _employments = New EmployeePortal.EmploymentsRepository(ContextFactory)
    End Sub

    Public Sub SaveChanges() Implements IDocumentsUnitOfWork.SaveChanges
        Using context = _contextFactory()
            ' The connection is opened explicitly before saving, and the Using block disposes the
            ' context afterward.
            context.Database.Connection.Open()
            SaveChanges(context)
        End Using
    End Sub

    ''' <summary>
    ''' Lets a caller supply its own context, which the caller then owns and disposes.
    ''' </summary>
    Public Sub SaveChanges(context As DataModels.HumanResources.Entities)
        _attachments.SaveChanges(context)

        ' Reached only if the attachment save does not throw, so a failed save keeps its pending
        ' changes.
        ClearChanges()
    End Sub

    Public Sub ClearChanges() Implements IDocumentsUnitOfWork.ClearChanges
        _attachments.ClearChanges()
    End Sub

End Class
End Namespace
