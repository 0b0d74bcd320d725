' Holds a saved task view: display data (color, names, sort position), how tasks are grouped and
' selected, sets of ids to filter by, and relative deadline, last-change and reminder ranges.
' CopyFrom overwrites this instance's values from another view by assigning references rather than
' cloning, so the filter sets and ranges end up shared between both objects.
Imports System
Imports System.Collections.Generic

Namespace TaskManagement

Public Class SmartView

    Private _ViewUID As Guid
    Private _Color As Int32
    Private _Name As String
    Private _ShortName As String
    Private _SortId As Integer
    Private _TaskGrouping As TaskGroupings
    Private _TaskSelection As TaskSelectionListContents

    ''' <summary>
    ''' Builds a new Guid from the same literal on each read, so callers must compare by value, not
    ''' by reference; every result is equal to the others.
    ''' </summary>
    Public Shared ReadOnly Property UserEmploymentIDPlaceholder As Guid
        Get
            Return New Guid("11111111-1111-1111-1111-111111111111")
        End Get
    End Property

    ''' <summary>
    ''' Leaves every filter set and range as Nothing; callers must assign them before use.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property ViewUID As Guid
        Get
            Return _ViewUID
        End Get
        Set(ByVal value As Guid)
            _ViewUID = value
        End Set
    End Property

    Public Property Color As Int32
        Get
            Return _Color
        End Get
        Set(ByVal value As Int32)
            _Color = value
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property ShortName As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            _ShortName = value
        End Set
    End Property

    Public Property SortId As Integer
        Get
            Return _SortId
        End Get
        Set(ByVal value As Integer)
            _SortId = value
        End Set
    End Property

    Public Property TaskGrouping As TaskGroupings
        Get
            Return _TaskGrouping
        End Get
        Set(ByVal value As TaskGroupings)
            _TaskGrouping = value
        End Set
    End Property

    Public Property TaskSelection As TaskSelectionListContents
        Get
            Return _TaskSelection
        End Get
        Set(ByVal value As TaskSelectionListContents)
            _TaskSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-properties with no initializer, so each set stays Nothing until assigned and readers
    ''' need a null check.
    ''' </summary>
    Public Property Employments As HashSet(Of Guid)
    Public Property Teams As HashSet(Of Guid)
    Public Property FilterContexts As HashSet(Of Guid)
    Public Property FilterCreators As HashSet(Of Guid)
    Public Property FilterEditors As HashSet(Of Guid)
    Public Property FilterObservers As HashSet(Of Guid)
    Public Property FilterPinTypes As HashSet(Of Guid)
    Public Property FilterProjects As HashSet(Of Guid)
    Public Property FilterStates As HashSet(Of Guid)
    Public Property FilterSprints As HashSet(Of Guid)
    Public Property FilterTypes As HashSet(Of Guid)
    Public Property FilterCustomerProjects As HashSet(Of Guid)
    Public Property FilterTeams As HashSet(Of Guid)
    ''' <summary>
    ''' TimeRange instances are relative ranges; call GetDates on them to get concrete start and end
    ''' times.
    ''' </summary>
    Public Property DeadlineRange As TimeRange
    Public Property LastChangeRange As TimeRange
    Public Property ReminderRange As TimeRange

    ''' <summary>
    ''' A Nothing argument is ignored and leaves the current values as they are. Sets and ranges are
    ''' copied by reference, so adding an id to FilterStates afterwards changes both views.
    ''' </summary>
    Public Sub CopyFrom(ByVal view As SmartView)
        If (view IsNot Nothing) Then
            ' ViewUID is copied too, so both views carry the same identifier afterwards.
            ViewUID = view.ViewUID
            Color = view.Color
            Name = view.Name
            ShortName = view.ShortName
            SortId = view.SortId
            TaskGrouping = view.TaskGrouping
            TaskSelection = view.TaskSelection
            FilterContexts = view.FilterContexts
            FilterCreators = view.FilterCreators
            FilterEditors = view.FilterEditors
            FilterObservers = view.FilterObservers
            FilterPinTypes = view.FilterPinTypes
            FilterProjects = view.FilterProjects
            FilterStates = view.FilterStates
            FilterSprints = view.FilterSprints
            FilterTypes = view.FilterTypes
            FilterCustomerProjects = view.FilterCustomerProjects
            FilterTeams = view.FilterTeams
            DeadlineRange = view.DeadlineRange
            LastChangeRange = view.LastChangeRange
            ReminderRange = view.ReminderRange
        End If
    End Sub

End Class

End Namespace
