Imports Lorvator.DataModels
Imports Models
Imports Models.Assignment
Imports Models.Repositories

Namespace Assignments
    Public Class MoneyAccountsRepository
        Implements IMoneyAccountsRepository
        ' Fields
        Private _contextFactory As Func(Of HumanResources.Entities)

        ' Constructors
        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            ' A null factory is rejected here, so later calls never fail on a missing factory.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If
            Me._contextFactory = contextFactory
        End Sub
    End Class
End Namespace
