Imports Models.Roadmaps.Goals

Namespace Roadmaps.Commands
Public Interface IOpenGoalCommand

    ''' <summary>
    ''' The overload by id returns the Goal. The overload that takes a Goal returns a Boolean
    ''' instead.
    ''' </summary>
    Function OpenGoal(ByVal goalId As Guid) As Goal

    ''' <summary>
    ''' Open goal
    ''' </summary>
    ''' <returns>Returns true if new goal is created or selected</returns>
    Function OpenGoal(goal As Goal) As Boolean

End Interface
End Namespace
