' Contract for end value calculations. Add, Delete and MarkAsChanged queue edits, ClearChanges
' discards them, and loading by model ids is awaitable.
Namespace Settlements

    Public Interface IEndValueCalculationsRepository

        Sub Add(ByVal calculation As EndValueCalculation)
        Sub Delete(ByVal calculation As EndValueCalculation)
        Sub MarkAsChanged(ByVal calculation As EndValueCalculation)
        Sub ClearChanges()

        Function GetCalculationsAsync(ByVal modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of EndValueCalculation))

    End Interface

End Namespace
