' Holds a user story's text, classification, sort data, creator and planned effort, plus the ids
' and display names of its related roadmap, goal, chapter, customer, project and employment. It
' inherits NotifierObject, but only PlannedFrom and PlannedUntil have backing fields and call
' OnPropertyChanged. All other properties are auto-properties, so changing them raises no change
' notification.
Imports HumanResourcesEnums
Namespace TaskManagement
Public Class UserStory
    Inherits NotifierObject

    Public Property Id As Guid
    Public Property Name As String
    Public Property Color As Integer
    Public Property Marker As UserStoryMarker
    Public Property Priority As UserStoryPriority
    Public Property SortId As Integer
    Public Property SortPrefix As String
    Public Property Typ As UserStoryTyp
    Public Property Template As UserStoryTemplate
    Public Property StoryId As String
    Public Property Text As String
    Public Property CreatorId As Guid
    Public Property CreatedAt As DateTime

    Public Property ExpenditureIntervall As UserStoryExpenditureIntervall
    Public Property PlannedExpenditure As Single
    Public Property PlannedFrom As Date?
        Get
            Return _plannedFrom
        End Get
        Set(value As Date?)
            ' Shared Equals compares the boxed nullable dates, so two empty values count as equal.
            ' Assigning the value already held therefore raises no PropertyChanged.
            If Not Equals(_plannedFrom, value) Then
                _plannedFrom = value
                OnPropertyChanged("PlannedFrom")
            End If
        End Set
    End Property

    Public Property PlannedUntil As Date?
        Get
            Return _plannedUntil
        End Get
        Set(value As Date?)
            ' Same equality guard as PlannedFrom, so only a real change of the end date notifies.
            If Not Equals(_plannedUntil, value) Then
                _plannedUntil = value
                OnPropertyChanged("PlannedUntil")
            End If
        End Set
    End Property

    Public Property StateId As Guid?
    Public Property TypeId As Guid?

    Public Property RoadmapId As Guid?
    Public Property RoadmapName As String

    Public Property GoalId As Guid?
    Public Property GoalName As String

    Public Property ChapterId As Guid?
    Public Property ChapterName As String

    Public Property CustomerId As Guid?
    Public Property CustomerName As String

    Public Property ProjectId As Guid?
    Public Property ProjectName As String
    ''' <summary>
    ''' When each user can add his own userstory; the user has not been selected it cant be in a
    ''' task-management
    ''' </summary>
    Public Property EmploymentId As Guid?
    Public Property EmploymentName As String

    ''' <summary>
    ''' Write these only through their properties; setting a field directly skips the change
    ''' notification.
    ''' </summary>
    Private _plannedFrom As Date?
    Private _plannedUntil As Date?
End Class
End Namespace
