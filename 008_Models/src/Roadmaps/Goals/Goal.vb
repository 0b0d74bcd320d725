Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Roadmaps.Goals

    ''' <summary>
    ''' Color, CategoryColor, GroupColor and ProjectColor start at -1 here, while the matching
    ''' Chapter colours start at 0.
    ''' </summary>
    Public Class Goal
        Inherits NotifierObject

        ''' <summary>
        ''' The unique identifier of the goal.
        ''' </summary>
        <DataMember>
        Public Property Id As Guid

        ''' <summary>
        ''' The id of the root of the goal tree which contains this goal.
        ''' </summary>
        <DataMember>
        Public Property RootId As Nullable(Of Guid)

        ''' <summary>
        ''' The id of the parent of the goal in the goal tree.
        ''' </summary>
        <DataMember>
        Public Property ParentId As Nullable(Of Guid)

        ''' <summary>
        ''' The name of the parent goal of the goal in the goal tree.
        ''' </summary>
        <DataMember>
        Public Property ParentName As String

        ''' <summary>
        ''' The name of the goal.
        ''' </summary>
        <DataMember>
        Public Property Name As String

        ''' <summary>
        ''' The shortname of the goal.
        ''' </summary>
        <DataMember>
        Public Property Shortname As String

        ''' <summary>
        ''' The sort id of the goal.
        ''' </summary>
        <DataMember>
        Public Property SortId As Integer

        ''' <summary>
        ''' The color of the goal.
        ''' </summary>
        <DataMember>
        Public Property Color As Integer = -1

        <DataMember>
        Public Property Priority As HumanResourcesEnums.GoalPriority

        ''' <summary>
        ''' The brackets are needed because Step is a Visual Basic keyword.
        ''' </summary>
        <DataMember>
        Public Property [Step] As Integer

        <DataMember>
        Public Property Note As String

        ''' <summary>
        ''' From and Until raise no change notification; only PlannedFrom and PlannedUntil raise
        ''' PropertyChanged.
        ''' </summary>
        <DataMember>
        Public Property From As Nullable(Of Date)

        <DataMember>
        Public Property Until As Nullable(Of Date)

        <DataMember>
        Public Property PlannedEffortInterval As GoalPlannedEffortInterval

        <DataMember>
        Public Property PlannedEffort As Single

        <DataMember>
        Public Property PlannedFrom As Nullable(Of Date)
            Get
                Return _plannedFrom
            End Get
            Set(value As Nullable(Of Date))
                ' PropertyChanged is raised only on a real change. Nothing to Nothing or an equal
                ' date is ignored, so a binding that writes back the same value triggers no
                ' further update.
                If Not Object.Equals(_plannedFrom, value) Then
                    _plannedFrom = value
                    ' Must match the property name exactly, otherwise bindings on PlannedFrom do
                    ' not refresh.
                    OnPropertyChanged("PlannedFrom")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Dim at class level makes the field private, so serialization and views go through the
        ''' property.
        ''' </summary>
        Dim _plannedFrom As Nullable(Of Date)

        Public Property PlannedUntil As Nullable(Of Date)
            Get
                Return _plannedUntil
            End Get
            Set(value As Nullable(Of Date))
                ' Same rule as PlannedFrom: an unchanged value, including Nothing, sends no
                ' notification.
                If Not Object.Equals(_plannedUntil, value) Then
                    _plannedUntil = value
                    OnPropertyChanged("PlannedUntil")
                End If
            End Set
        End Property
        Dim _plannedUntil As Nullable(Of Date)

        ''' <summary>
        ''' The id of the type of the goal.
        ''' </summary>
        <DataMember>
        Public Property TypeId As Nullable(Of Guid)

        ''' <summary>
        ''' The typeIcon of the goal.
        ''' </summary>
        <DataMember>
        Public Property TypeIcon As Byte()

        ''' <summary>
        ''' The id of the symbol of the goal.
        ''' </summary>
        <DataMember>
        Public Property SymbolId As Nullable(Of Guid)

        ''' <summary>
        ''' The symbol of the goal.
        ''' </summary>
        <DataMember>
        Public Property SymbolIcon As Byte()

        ''' <summary>
        ''' The id of the state of the goal.
        ''' </summary>
        <DataMember>
        Public Property StateId As Nullable(Of Guid)

        ''' <summary>
        ''' The state icon of the goal.
        ''' </summary>
        <DataMember>
        Public Property StateIcon As Byte()

        ''' <summary>
        ''' The id of the category of the goal.
        ''' </summary>
        <DataMember>
        Public Property CategoryId As Nullable(Of Guid)

        ''' <summary>
        ''' The category name of the goal.
        ''' </summary>
        <DataMember>
        Public Property CategoryName As String

        ''' <summary>
        ''' The category color of the goal.
        ''' </summary>
        <DataMember>
        Public Property CategoryColor As Integer = -1

        ''' <summary>
        ''' The id of the group of the goal.
        ''' </summary>
        <DataMember>
        Public Property GroupId As Nullable(Of Guid)

        ''' <summary>
        ''' The group name of the goal.
        ''' </summary>
        <DataMember>
        Public Property GroupName As String

        ''' <summary>
        ''' The group color of the goal.
        ''' </summary>
        <DataMember>
        Public Property GroupColor As Integer = -1

        ''' <summary>
        ''' The id of the project of the goal.
        ''' </summary>
        <DataMember>
        Public Property ProjectId As Nullable(Of Guid)

        ''' <summary>
        ''' The project name of the goal.
        ''' </summary>
        <DataMember>
        Public Property ProjectName As String

        ''' <summary>
        ''' The project color of the goal.
        ''' </summary>
        <DataMember>
        Public Property ProjectColor As Integer = -1
    End Class
End Namespace
