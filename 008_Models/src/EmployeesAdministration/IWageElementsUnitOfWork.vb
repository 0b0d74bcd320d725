' Pairs the wage element and payment date repositories with a single asynchronous SaveAsync call.
Imports System.Threading.Tasks

Namespace EmployeesAdministration
Public Interface IWageElementsUnitOfWork
    ReadOnly Property Elements() As IWageElementsRepository
    ReadOnly Property PaymentDates() As IWageElementPaymentDatesRepository

    Function SaveAsync() As Task
End Interface
End Namespace
