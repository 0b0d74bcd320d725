' A receiver is identified by the linked record (EmpfängerLinkTypen and link id) plus the receiver
' (EmpfängerTypen and receiver id). GetReceivers covers many linked records of one type.
' GetReceivedObjectIds returns only Guids for a query instead of full Receiver objects.
Imports Models.Common
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Common
    Public Interface IReceiversRepository
        Sub Add(receiver As Receiver)
        Sub Delete(receiver As Receiver)
        Sub MarkAsChanged(receiver As Receiver)
        Sub ClearChanges()
        Sub SaveChanges()
        Function GetItem(id As Guid) As Receiver
        Function GetItems(query As IQuery(Of Receiver)) As IEnumerable(Of Receiver)
        Function GetReceivedObjectIds(query As IQuery(Of Receiver)) As IEnumerable(Of Guid)
        Function GetReceiver(linkType As EmpfängerLinkTypen, linkUID As Guid, receiverType As EmpfängerTypen, receiverUID As Guid) As Receiver
        Function GetReceivers(linkType As EmpfängerLinkTypen, linkUIDs As IEnumerable(Of Guid)) As IEnumerable(Of Receiver)
    End Interface
End Namespace
