Imports System.Runtime.Serialization

Namespace Roadmaps.Goals

    ''' <summary>
    ''' Links one goal to one roadmap. Id identifies this link, not the goal or the roadmap. Nothing
    ''' here stops two links with the same GoalId and RoadmapId.
    ''' </summary>
    Public Class GoalAssignment
        ''' <summary>
        ''' The unique identifier of the GoalAssignment-Object.
        ''' </summary>
        <DataMember>
        Public Property Id As Guid

        ''' <summary>
        ''' The id of the goal of the goal assignment.
        ''' </summary>
        <DataMember>
        Public Property GoalId As Guid

        ''' <summary>
        ''' The id of the roadmap of the goal assignment.
        ''' </summary>
        <DataMember>
        Public Property RoadmapId As Guid

        ''' <summary>
        ''' The name of the roadmap of the goal assignment.
        ''' </summary>
        <DataMember>
        Public Property RoadmapName As String

        ''' <summary>
        ''' The color of the roadmap of the goal assignment.
        ''' </summary>
        <DataMember>
        Public Property RoadmapColor As Integer
    End Class
End Namespace
