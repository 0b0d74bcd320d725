Namespace SimpleList
    ''' <summary>
    ''' The data components that edit the simple lists of a linked object and their items, with the
    ''' tasks and customer projects that name the linked object.
    ''' </summary>
    Public Interface ISimpleListDataComponentSystem
        Inherits IDataComponentSystem, ISimpleListDataComponent, ISimpleListItemDataComponent, TaskManagement.ITaskDataComponent, CustomerManagement.ICustomerProjectDataComponent
    End Interface
End Namespace
