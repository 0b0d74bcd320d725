' Edits a Vorgangspositionen entry, passes on a saveToDatabase flag, and returns a position
' object.
Imports Lorvator.DataModels.HumanResources

Namespace CustomerManagement
    Public Interface IEditProcessPositionCommand

        Function EditProcessPosition(position As Vorgangspositionen, saveToDatabase As Boolean) As Vorgangspositionen

    End Interface
End Namespace
