' Carries the values for creating a new task or feed item as public fields plus three enum
' properties. The parameterless constructor leaves everything at its default. The second
' constructor copies a subset from an existing TaskManagement.TaskData, takes the creator
' employment from its argument and gives the new item a fresh identifier. Fields it does not
' assign, such as Name, Text, Tags, MeetingUIDs, Deadline, Reminder, ChapterId, GoalId,
' NotificationLevel and MyDay, stay at their defaults for the caller to fill.
Imports HumanResourcesEnums

Namespace Tasks


Public Class NewTaskData


    Public TaskOrFeedUID As Guid

    Public AssistentUID As Guid?
    Public ContextUID As Guid?
    Public CreatorEmploymentUID As Guid
    Public CustomerUID As Guid?
    Public CustomerProjectUID As Guid?
    Public CustomerReferencePartnerUID As Guid?
    Public DepartmentUID As Guid?
    Public EditorUID As Guid?
    Public EventUID As Guid?
    Public FactoryUID As Guid
    Public MeetingUIDs As IEnumerable(Of Guid)
    Public ObserverUID As Guid?
    Public ParentTaskOrAnsweredFeedUID As Guid?
    Public PreviousTaskOrFeedTaskUID As Guid?
    Public ProjectUID As Guid
    Public RoomReservationUID As Guid?
    Public RootTaskUID As Guid?
    Public SprintUID As Guid?

    Public Tags As IEnumerable(Of Guid)
    Public TeamUID As Guid?
    Public TypeUID As Guid?
    Public StateUID As Guid?
    Public StoryId As Guid?
    Public RoadmapId As Guid?

    Public ChapterId As Guid?
    Public GoalId As Guid?

    Public Color As Integer
    Public Deadline As Date?
    Public Reminder As Date?
    Public Name As String
    Public Priority As Integer
    Public Stars As Integer

    Public Marker As Integer
    Public Text As String
    Public RtfText As String
    Public HtmlText As String

    Public PlannedHours As Decimal
    Public PlannedDays As Decimal
    Public PlannedCosts As Decimal
    Public PlannedFrom As Date?
    Public PlannedTo As Date?
    Public WorkedHours As Decimal
    Public WorkedDays As Decimal
    Public WorkedCosts As Decimal
    Public Price As Decimal

    Public Property Kind As TaskArten

    Public Property NotificationLevel As NotificationLevel
    Public Property MyDay As TaskInMyDayAnzeigen

    Public Sub New()

    End Sub

    ''' <summary>
    ''' task must not be null; the first member access would throw a NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal task As Models.TaskManagement.TaskData, creatorEmployment As Guid)
        AssistentUID = task.AssistentUID
        Color = task.Color
        ContextUID = task.ContextUID
        CreatorEmploymentUID = creatorEmployment
        CustomerProjectUID = task.CustomerProjectId
        CustomerReferencePartnerUID = task.CustomerContactPersonId
        CustomerUID = task.CustomerId
        DepartmentUID = task.DepartmentUID
        EditorUID = task.EditorUID
        EventUID = task.EventUID
        FactoryUID = task.FactoryUID
        ' Kind is set to Aufgabe whatever the source task is.
        Kind = TaskArten.Aufgabe
        Marker = task.Marker
        ObserverUID = task.ObserverUID
        ' A Guid.Empty parent becomes null. The CType is needed because otherwise If would infer
        ' Guid and turn Nothing into Guid.Empty again.
        ParentTaskOrAnsweredFeedUID = If(task.ParentUID <> Guid.Empty, task.ParentUID, CType(Nothing, Guid?))
        ' Several targets have differently named sources: PlannedHours takes PlannedDuration,
        ' PlannedDays takes PlannedDurationDays, and the worked values take Costs, DurationDays
        ' and Duration.
        PlannedCosts = task.PlannedCosts
        PlannedDays = task.PlannedDurationDays
        PlannedHours = task.PlannedDuration
        Price = task.Price
        Priority = task.Priority
        ProjectUID = task.ProjectUID
        RootTaskUID = task.RootUID
        SprintUID = task.SprintUID
        Stars = task.Stars
        StateUID = task.StateUID
        ' A new Guid is generated, so the created item never reuses the source task's identifier.
        TaskOrFeedUID = Guid.NewGuid
        TeamUID = task.TeamUID
        TypeUID = task.TypeUID
        WorkedCosts = task.Costs
        WorkedDays = task.DurationDays
        WorkedHours = task.Duration
        StoryId = task.StoryId
        RoadmapId = task.RoadmapId

    End Sub

End Class
End Namespace
