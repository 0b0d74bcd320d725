' Stages added, changed and deleted wage element payment dates into an Entities context supplied
' by the caller, mapping WageElementPaymentDate to LohnbestandteilZahlungstermine rows. Reads open
' their own short-lived context from the factory and project rows back into
' WageElementPaymentDate. The loaded list is then passed to HandleLocalChanges. SaveChanges only
' stages work in the context it is given, and committing it is left to whoever owns that context.
Imports Repositories.Employees
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration
Imports System.Data.Entity
Imports HumanResources.WageElements
Imports System.Threading.Tasks
Imports HumanResourcesEnums

Namespace EmployeesAdministration
    Public Class WageElementPaymentDatesRepository
        Inherits RepositoryBase(Of WageElementPaymentDate)
        Implements IWageElementPaymentDatesRepository

        ''' <summary>
        ''' Used only for reads. Each query creates and disposes its own context.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)


        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory

        End Sub


        ''' <summary>
        ''' These overrides pass straight through to RepositoryBase, so the base behaviour also
        ''' serves the repository interface.
        ''' </summary>
        Public Overrides Sub Add(payment As WageElementPaymentDate) Implements IWageElementPaymentDatesRepository.Add

            MyBase.Add(payment)

        End Sub

        Public Overrides Sub Delete(payment As WageElementPaymentDate) Implements IWageElementPaymentDatesRepository.Delete

            MyBase.Delete(payment)

        End Sub

        Public Overrides Sub MarkAsChanged(payment As WageElementPaymentDate) Implements IWageElementPaymentDatesRepository.MarkAsChanged

            MyBase.MarkAsChanged(payment)

        End Sub

        Public Overrides Sub ClearChanges() Implements IWageElementPaymentDatesRepository.ClearChanges

            MyBase.ClearChanges()

        End Sub

        ''' <summary>
        ''' Runs adds, then updates, then deletes. SaveChanged reads rows from the database, so a
        ''' payment added in the same batch is not found there yet and its pending change is
        ''' skipped.
        ''' </summary>
        Public Overloads Sub SaveChanges(context As Entities)

            If _added.Count > 0 Then SaveAdded(context)
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)

        End Sub

        Private Sub SaveAdded(context As Entities)

            ' CByte raises an OverflowException for a DayOption value outside 0 to 255.
            context.LohnbestandteilZahlungstermineSet.AddRange(_added.Select(Function(payment) New LohnbestandteilZahlungstermine With {
                                                                    .LohnbestandteilUID = payment.ElementId,
                                                                    .TerminUID = payment.Id,
                                                                    .Monat = payment.Month,
                                                                    .Tag = payment.Day,
                                                                    .Tagesoption = CByte(payment.DayOption)}))

        End Sub

        Private Sub SaveChanged(context As Entities)

            Dim changedPaymentIds = _changed.Select(Function(x) x.Id)
            ' ToDictionary throws if two rows share a TerminUID. Changed ids with no stored row
            ' are skipped. Only month, day and day option are copied, so ElementId is never
            ' updated.
            Dim _payments =
                context.LohnbestandteilZahlungstermineSet.Where(Function(x) changedPaymentIds.Contains(x.TerminUID)).ToDictionary(Function(x) x.TerminUID, Function(x) x)
            Dim payment As LohnbestandteilZahlungstermine = Nothing

            For Each item In _changed
                If _payments.TryGetValue(item.Id, payment) Then
                    With item
                        payment.Monat = .Month
                        payment.Tag = .Day
                        payment.Tagesoption = CByte(.DayOption)
                    End With
                End If
            Next

        End Sub

        Private Sub SaveDeleted(context As Entities)

            Dim deletedPaymentIds = _deleted.Select(Function(x) x.Id)
            ' Rows are matched by TerminUID, so the pending objects themselves need not be
            ' attached to this context.
            context.LohnbestandteilZahlungstermineSet.RemoveRange(context.LohnbestandteilZahlungstermineSet.Where(
                                                                      Function(x) deletedPaymentIds.Contains(x.TerminUID)))

        End Sub

        Public Async Function GetPaymentDatesAsync(elementIds As IEnumerable(Of Guid)) As Task(Of IList(Of WageElementPaymentDate)) Implements IWageElementPaymentDatesRepository.GetPaymentDatesAsync

            ' Null or empty input returns an empty array without opening a context.
            If elementIds Is Nothing OrElse elementIds.Count = 0 Then Return New WageElementPaymentDate() {}

            Dim dbPayments = Await GetPaymentDatesAsync(Function(x) elementIds.Contains(x.LohnbestandteilUID))
            ' HandleLocalChanges receives the loaded list, Id as the matching key, and an
            ' ElementId filter equal to the database query's.
            HandleLocalChanges(dbPayments, Function(x) x.Id, Function(x) elementIds.Contains(x.ElementId))

            Return dbPayments

        End Function

        Private Async Function GetPaymentDatesAsync(query As Expressions.Expression(Of Func(Of LohnbestandteilZahlungstermine, Boolean))) As Task(Of List(Of WageElementPaymentDate))

            ' The Await stays inside Using, so the context is disposed only after the query has
            ' completed.
            Using context = _contextFactory.Invoke
                Return Await GetPaymentDatesAsync(context, query).ConfigureAwait(False)
            End Using

        End Function

        Private Async Function GetPaymentDatesAsync(context As Entities, query As Expressions.Expression(Of Func(Of LohnbestandteilZahlungstermine, Boolean))) As Task(Of List(Of WageElementPaymentDate))

            ' The filter runs in the database, and Tagesoption is cast back to PaymentDayOptions,
            ' the reverse of the byte conversion used when saving.
            Return Await context.LohnbestandteilZahlungstermineSet.Where(query).Select(
                Function(payment) New WageElementPaymentDate With {
                    .Day = payment.Tag,
                    .DayOption = CType(payment.Tagesoption, HumanResourcesEnums.WageElements.PaymentDayOptions),
                    .ElementId = payment.LohnbestandteilUID,
                    .Id = payment.TerminUID,
                    .Month = payment.Monat}).ToListAsync.ConfigureAwait(False)

        End Function

    End Class
End Namespace
