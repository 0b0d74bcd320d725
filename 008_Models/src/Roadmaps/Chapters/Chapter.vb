' Describes one roadmap chapter as a data contract, with tree links through RootId and ParentId,
' display fields such as name, color, priority and marker, and id and name references to a goal,
' project, state, type, category and group. Only members marked DataMember take part in data
' contract serialization, so the planned dates and the creator and creation fields are left out.
' PlannedFrom and PlannedUntil are the only properties that raise change notification through the
' inherited OnPropertyChanged.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Roadmaps.Chapters

    <DataContract>
    Public Class Chapter
        Inherits NotifierObject

        <DataMember>
        Public Property Id As Guid

        <DataMember>
        Public Property RootId As Nullable(Of Guid)

        <DataMember>
        Public Property ParentId As Nullable(Of Guid)

        <DataMember>
        Public Property ParentName As String

        <DataMember>
        Public Property Name As String

        <DataMember>
        Public Property Shortname As String

        <DataMember>
        Public Property SortId As Integer

        <DataMember>
        Public Property Color As Integer

        <DataMember>
        Public Property Note As String

        <DataMember>
        Public Property Priority As HumanResourcesEnums.ChapterPriority

        <DataMember>
        Public Property Marker As HumanResourcesEnums.ChapterMarker

        ''' <summary>
        ''' Raises a change notification only when the stored value really changes, so bound views
        ''' are not refreshed by repeated assignments.
        ''' </summary>
        Public Property PlannedFrom As Nullable(Of Date)
            Get
                Return _plannedFrom
            End Get
            Set(value As Nullable(Of Date))
                ' Object.Equals compares the boxed nullable dates by value and treats two empty
                ' values as equal, so assigning the same date twice, or Nothing while already
                ' empty, raises no event.
                If Not Object.Equals(_plannedFrom, value) Then
                    _plannedFrom = value
                    OnPropertyChanged("PlannedFrom")
                End If
            End Set
        End Property
        Dim _plannedFrom As Nullable(Of Date)

        ''' <summary>
        ''' Follows the same compare-then-notify rule as PlannedFrom, with its own backing field and
        ''' property name.
        ''' </summary>
        Public Property PlannedUntil As Nullable(Of Date)
            Get
                Return _plannedUntil
            End Get
            Set(value As Nullable(Of Date))
                If Not Object.Equals(_plannedUntil, value) Then
                    _plannedUntil = value
                    OnPropertyChanged("PlannedUntil")
                End If
            End Set
        End Property
        Dim _plannedUntil As Nullable(Of Date)

        <DataMember>
        Public Property From As Nullable(Of DateTime)

        <DataMember>
        Public Property Until As Nullable(Of DateTime)

        Public Property CreatorId As Guid

        Public Property CreatorName As String

        Public Property CreatedAt As DateTime

        <DataMember>
        Public Property GoalId As Nullable(Of Guid)

        <DataMember>
        Public Property GoalName As String

        <DataMember>
        Public Property ProjectId As Nullable(Of Guid)

        <DataMember>
        Public Property ProjectName As String

        <DataMember>
        Public Property StateId As Nullable(Of Guid)

        <DataMember>
        Public Property TypeId As Nullable(Of Guid)

        <DataMember>
        Public Property CategoryId As Nullable(Of Guid)

        <DataMember>
        Public Property CategoryName As String

        <DataMember>
        Public Property CategoryColor As Integer

        <DataMember>
        Public Property GroupId As Nullable(Of Guid)

        <DataMember>
        Public Property GroupName As String

        <DataMember>
        Public Property GroupColor As Integer
    End Class
End Namespace
