' Declares add, delete and change marking for sync masters, ClearChanges and SaveChanges calls,
' and a lookup of sync masters by customer ids.
Imports System.Linq.Expressions

Namespace CustomerManagement

Public Interface ISyncMastersRepository

    Sub Add(ByVal master As SyncMaster)

    Sub Delete(ByVal master As SyncMaster)

    Sub MarkAsChanged(ByVal master As SyncMaster)

    Sub ClearChanges()

    Sub SaveChanges()

    Function GetSyncMasters(ByVal customerIds As IEnumerable(Of Guid)) As IEnumerable(Of SyncMaster)

End Interface
End Namespace
