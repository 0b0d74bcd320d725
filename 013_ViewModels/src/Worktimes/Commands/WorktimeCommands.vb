' Declares worktime commands for creating worktimes from parameters, editing one by employment and
' time id, showing a worktime's sales, and reading or setting a ZeitenStatusEinsatz state.
Namespace Worktimes.Commands


    Public Interface ICreateWorktimeCommand
        Function CreateWorktime(presets As Models.Worktimes.CreateWorktimeParameters) As Boolean
    End Interface

    Public Interface IEditWorktimeCommand
        Function EditWorktime(userEmploymentUID As Guid, timeUID As Guid) As Boolean
    End Interface


    Public Interface IShowWorktimeSalesCommand
        Sub ShowWorktimeSales(timeUID As Guid)
    End Interface

    Public Interface IWorktimeStateCommand
        ''' <summary>
        ''' The result is nullable, but SetState requires a concrete value, so a Nothing from
        ''' GetState cannot be passed back.
        ''' </summary>
        Function GetState() As HumanResourcesEnums.ZeitenStatusEinsatz?
        Sub SetState(timeId As Guid, state As HumanResourcesEnums.ZeitenStatusEinsatz)
    End Interface


End Namespace
