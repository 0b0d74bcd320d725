Imports System.Runtime.CompilerServices
Imports Lorvator.DataModels.HumanResources

Namespace TaskManagement
    ''' <summary>
    ''' What the task edit screen does with the repeat record of 009's data model.
    ''' </summary>
    Public Module RepeatsExtensions
        ''' <summary>
        ''' Makes the task one of the repeat's tasks.
        ''' </summary>
        <Extension>
        Public Sub AddTask(repeat As Repeats, task As Models.TaskManagement.TaskData)
            task.RepeatUID = repeat.RepeatUID
        End Sub
    End Module
End Namespace
