' Produces an integer customer id asynchronously, to be awaited as a Task.
Imports System.Threading.Tasks

Namespace CustomerManagement.Commands
    Public Interface IGenerateCustomerIdCommand

        Function GetCustomerIdAsync() As Task(Of Integer)

    End Interface
End Namespace
