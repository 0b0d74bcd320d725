''' <summary>
''' Save-and-clear contract; IRepository(Of TItem) adds Add, MarkAsChanged and Delete per item.
''' </summary>
Public Interface IRepository
    Sub SaveChanges()
    Sub ClearChanges()
End Interface

Public Interface IRepository(Of TItem)
    Inherits IRepository
    Sub Add(ByVal item As TItem)
    Sub MarkAsChanged(ByVal item As TItem)
    Sub Delete(ByVal item As TItem)
End Interface
