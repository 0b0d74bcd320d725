' Declares types that expose a read-only collection of task preset overwritings.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface ITaskPresetOverwritable
        ReadOnly Property TaskPresetOverwritings As TaskPresetOverwritingsCollection
    End Interface
End Namespace
