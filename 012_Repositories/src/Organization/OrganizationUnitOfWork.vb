' Collects terminal changes and writes them through one database context. The constructor builds a
' TerminalsRepository from the same context factory, and Terminals exposes it to callers.
' SaveChanges opens a fresh context and connection, has the repository queue its pending changes
' on that context, commits them in one call and then discards the queued changes.
Imports HR = Lorvator.DataModels.HumanResources
Imports ORGM = Models.Organization

Namespace Organization
    Public Class OrganizationUnitOfWork
        Implements ORGM.IOrganizationUnitOfWork

        Private _terminals As TerminalsRepository
        Private _contextFactory As Func(Of HR.Entities)

        Sub New(contextFactory As Func(Of HR.Entities))
            ' Rejecting a null factory here makes the failure surface at construction rather than
            ' at the first save.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
            _terminals = New TerminalsRepository(contextFactory)
        End Sub

        ''' <summary>
        ''' Die Klasse zur Verarbeitung der Terminals.
        ''' </summary>
        Public ReadOnly Property Terminals As ORGM.ITerminalsRepository Implements ORGM.IOrganizationUnitOfWork.Terminals
            Get
                Return _terminals
            End Get
        End Property

        ''' <summary>
        ''' Verwirft alle geänderten Daten.
        ''' </summary>
        Public Sub ClearChanges() Implements ORGM.IOrganizationUnitOfWork.ClearChanges
            _terminals.ClearChanges()
        End Sub

        ''' <summary>
        ''' Speichert die geänderten Daten.
        ''' </summary>
        Public Sub SaveChanges() Implements ORGM.IOrganizationUnitOfWork.SaveChanges
            Using context As HR.Entities = _contextFactory.Invoke()
                context.Database.Connection.Open()
                _terminals.SaveChanges(context)
                context.SaveChanges()
                ' This is reached only if context.SaveChanges returns without throwing, so a
                ' failed save leaves the pending terminal changes queued for another attempt.
                ClearChanges()
            End Using
        End Sub

    End Class
End Namespace
