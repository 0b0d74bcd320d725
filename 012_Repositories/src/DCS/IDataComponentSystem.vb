Namespace Global.Models

    ''' <summary>
    ''' Marks an interface that the Kernel implements from the data components it extends.
    ''' SaveChanges and ClearChanges act on all of its repositories at once.
    ''' </summary>
    Public Interface IDataComponentSystem
        Inherits IRepository
    End Interface

End Namespace
