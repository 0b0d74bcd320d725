' Adds a Vorgangspositionen entry to a process at positionIndex, with or without an article id;
' both overloads take a saveToDatabase flag and return the position.
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Interface IAddProcessPositionCommand

        Function AddProcessPosition(processUID As Guid, positionIndex As Int32, saveToDatabase As Boolean) As Vorgangspositionen

        Function AddProcessPosition(processUID As Guid, articleUID As Guid, positionIndex As Int32, saveToDatabase As Boolean) As Vorgangspositionen

    End Interface
End Namespace
