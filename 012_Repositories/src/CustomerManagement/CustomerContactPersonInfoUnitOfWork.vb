' Groups a contacts repository and a customer contact-ways repository behind one interface. The
' constructor builds both from the same context factory, which it passes on without invoking.
' Callers reach each repository through a read-only property typed as its interface.
Imports System.Data.Entity
Imports Models.CustomerManagement
Imports Lorvator.DataModels.HumanResources


Namespace CustomerManagement
    Public Class CustomerContactPersonInfoUnitOfWork
        Implements ICustomerContactPersonInfoUnitOfWork

        Private _contacts As ContactsRepository
        Private _contactWays As CustomerContactWaysRepository

        Public ReadOnly Property Contacts As IContactsRepository Implements ICustomerContactPersonInfoUnitOfWork.Contacts
            Get
                Return _contacts
            End Get
        End Property

        Public ReadOnly Property ContactWays As IContactWaysRepository Implements ICustomerContactPersonInfoUnitOfWork.ContactWays
            Get
                Return _contactWays
            End Get
        End Property

        Public Sub New(contextFactory As System.Func(Of Entities))
            ' A null factory fails at once, before either repository is created.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            _contacts = New ContactsRepository(contextFactory)
            _contactWays = New CustomerContactWaysRepository(contextFactory)
        End Sub
    End Class
End Namespace
