' Groups the wage element and payment date repositories so that their pending changes are saved
' together. Both repositories are built from one context factory. SaveAsync opens a single new
' context, lets each repository apply its queued changes to it, commits them in one
' SaveChangesAsync call, and only then empties both queues. If the commit throws, ClearChanges is
' skipped, so the queued changes stay in place for another attempt.
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration

Namespace EmployeesAdministration
    Public Class WageElementsUnitOfWork : Implements IWageElementsUnitOfWork


        Private _elements As WageElementsRepository
        Private _paymentDates As WageElementPaymentDatesRepository
        ''' <summary>
        ''' Kept so that SaveAsync can create its own context; the two repositories receive the same
        ''' factory.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public ReadOnly Property Elements As IWageElementsRepository Implements IWageElementsUnitOfWork.Elements
            Get
                Return _elements
            End Get
        End Property

        Public ReadOnly Property PaymentDates As IWageElementPaymentDatesRepository Implements IWageElementsUnitOfWork.PaymentDates
            Get
                Return _paymentDates
            End Get
        End Property


        Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
            _elements = New WageElementsRepository(contextFactory)
            _paymentDates = New WageElementPaymentDatesRepository(contextFactory)

        End Sub

        Private Sub ClearChanges()
            _elements.ClearChanges()
            _paymentDates.ClearChanges()
        End Sub


        Public Async Function SaveAsync() As Task Implements IWageElementsUnitOfWork.SaveAsync

            Using cnt = _contextFactory.Invoke
                ' Change detection is turned off while the repositories attach and edit entities,
                ' which avoids a detection pass on each call.
                cnt.Configuration.AutoDetectChangesEnabled = False
                ' A connection opened by the caller stays open for the context's lifetime, so the
                ' repositories' queries reuse it instead of reopening it each time.
                Await cnt.Database.Connection.OpenAsync.ConfigureAwait(False)
                Await Task.Run(Sub()
                                   _elements.SaveChanges(cnt)
                                   _paymentDates.SaveChanges(cnt)
                               End Sub).ConfigureAwait(False)

                ' Turned back on so that SaveChangesAsync runs change detection and picks up
                ' property edits made to tracked entities.
                cnt.Configuration.AutoDetectChangesEnabled = True
                Await cnt.SaveChangesAsync
                ClearChanges()
            End Using

        End Function
    End Class
End Namespace
