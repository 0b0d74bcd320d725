' Declares adding and change marking for message receivers, ClearChanges and SaveChanges, and a
' receiver lookup filtered by an IQuery.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace EmployeePortal
Public Interface IMessageReceiversRepository

    Sub Add(ByVal receiver As MessageReceiver)

    Sub MarkAsChanged(ByVal receiver As MessageReceiver)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetReceivers(ByVal query As IQuery(Of MessageReceiver)) As IEnumerable(Of MessageReceiver)
End Interface
End Namespace
