Namespace Roadmaps.Goals
    ''' <summary>
    ''' Exposes the goals repository through a single read-only property, with no other members.
    ''' </summary>
    Public Interface IGoalsDataComponent
        ReadOnly Property Goals As IGoalsRepository
    End Interface

    Public Interface IGoalsRepository
        Inherits IRepository

        Sub Add(goal As Goal)
        Sub MarkAsChanged(goal As Goal)
        Sub Delete(goal As Goal)

        ''' <summary>
        ''' Looks up one goal by its Guid; what comes back for an unknown id is left to the
        ''' implementation.
        ''' </summary>
        Function GetGoal(id As Guid) As Goal
        ''' <summary>
        ''' Unlike GetGoals, narrows the result to the goals of one roadmap, keyed by that roadmap's
        ''' Guid.
        ''' </summary>
        Function GetRoadmapGoals(roadmapId As Guid) As IList(Of Goal)
        Function GetGoals() As IList(Of Goal)

        ''' <summary>
        ''' Assignments have only Add and Delete; there is no MarkAsChanged for GoalAssignment.
        ''' </summary>
        Sub AddAssignment(assignment As GoalAssignment)
        Sub DeleteAssignment(assignment As GoalAssignment)

        ''' <summary>
        ''' Assignments can be read only per goal; there is no lookup of a single assignment or of
        ''' all assignments.
        ''' </summary>
        Function GetGoalAssignments(goalId As Guid) As IList(Of GoalAssignment)
    End Interface
End Namespace
