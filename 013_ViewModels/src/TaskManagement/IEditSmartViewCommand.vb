' Edits an existing smart view or creates a new one, each returning a Boolean.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Interface IEditSmartViewCommand
        Function EditSmartView(view As SmartView) As Boolean
        Function CreateSmartView() As Boolean
    End Interface
End Namespace
