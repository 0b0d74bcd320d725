Imports Lorvator.DataModels.HumanResources
Imports Models.Absences

Namespace Absences
    ''' <summary>
    ''' The employments and their absences over one context factory, as absences are copied from
    ''' one employment's year.
    ''' </summary>
    <RepositoryComponent>
    Public Class CopyAbsencesUnitOfWork
        Implements ICopyAbsencesUnitOfWork

        Private _absences As Employees.AbsencesRepository
        Private _employments As Employees.EmploymentsRepository

        ''' <summary>
        ''' Both repositories are built here over the same context factory and kept for the unit's
        ''' lifetime. The properties return these same instances on every read.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            ' The check runs before either repository is built, so a missing factory fails here
            ' rather than later inside a query.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _absences = New Employees.AbsencesRepository(contextFactory)
            _employments = New Employees.EmploymentsRepository(contextFactory)
        End Sub

        Public ReadOnly Property Absences As Models.Employees.IAbsencesRepository Implements ICopyAbsencesUnitOfWork.Absences
            Get
                Return _absences
            End Get
        End Property

        Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements ICopyAbsencesUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property
    End Class
End Namespace
