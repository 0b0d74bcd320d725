' Declares add, delete and change marking for wage element payment dates, ClearChanges, and
' asynchronous loading of the payment dates for a set of element ids.
Imports System.Threading.Tasks
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace EmployeesAdministration
Public Interface IWageElementPaymentDatesRepository

    Sub Add(ByVal payment As WageElementPaymentDate)
    Sub Delete(ByVal payment As WageElementPaymentDate)

    Sub MarkAsChanged(ByVal payment As WageElementPaymentDate)

    Sub ClearChanges()

    Function GetPaymentDatesAsync(ByVal elementIds As IEnumerable(Of Guid)) As Task(Of IList(Of WageElementPaymentDate))

End Interface
End Namespace
