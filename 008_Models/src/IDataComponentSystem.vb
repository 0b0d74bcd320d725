''' <summary>
''' A set of data components that are saved or discarded together. The data component systems
''' inherit it beside their data components, and the kernel hands out only interfaces that do.
''' </summary>
Public Interface IDataComponentSystem
    Inherits IRepository
End Interface
