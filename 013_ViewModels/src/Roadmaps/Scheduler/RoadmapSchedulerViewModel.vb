' Builds the scheduler's appointment list from roadmap content (goals, chapters and user stories)
' and rebuilds it whenever the content source raises ContentItemsChanged or the visible-type list
' is replaced. Both triggers go through TryLoadAppointments. It assigns a freshly built collection
' to Appointments, so PropertyChanged and AppointmentsChanged fire on each reload. GetAppointments
' walks the visible types in list order and pairs each model object with the content item that has
' the same Id. CheckAppointment repairs inverted date ranges before each appointment is added.
Imports Models.Common.Collections
Imports ViewModels.Roadmaps.Lists

Namespace Roadmaps.Scheduler

    Public Class RoadmapSchedulerViewModel
        Inherits AutoSaveViewModelBase
        Private _roadmapContent As INotifyRoadmapContentChanged
        Dim _dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem


        Public Event AppointmentsChanged(sender As Object, e As EventArgs)

        Public Sub New(dataComponents As Models.Roadmaps.IRoadmapsDataComponentSystem, roadmapContentChanged As INotifyRoadmapContentChanged, optional services As ViewModels.Services.IServicesFactory  = Nothing)
            _dataComponents = ArgumentNull(dataComponents, Nothing, ".ctor")
            SetServices(services)
            _roadmapContent = roadmapContentChanged
            ' roadmapContentChanged must not be Nothing, because AddHandler dereferences it here.
            ' No load happens during construction, so Appointments stays empty until the first
            ' content change or visible-type change.
            AddHandler _roadmapContent.ContentItemsChanged, AddressOf HandleRoadmapContentChanged
        End Sub

        Private Sub OnAppointmentsChanged()
            RaiseEvent AppointmentsChanged(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Starts as an empty collection, so bindings never see Nothing before the first load.
        ''' </summary>
        Private _appointments As New ObservableCollection(Of AppointmentBase)
        Public Property Appointments As ObservableCollection(Of AppointmentBase)
            Get
                Return _appointments
            End Get
            Set(value As ObservableCollection(Of AppointmentBase))
                ' Object.Equals compares collection references, so each reload's new instance
                ' always counts as a change.
                If Not Object.Equals(_appointments, value) Then
                    _appointments = value
                    OnPropertyChanged(NameOf(Appointments))
                    OnAppointmentsChanged()
                End If

            End Set
        End Property

        ''' <summary>
        ''' The values are boxed as Object, and VisibleAppointmentTypes casts them back to
        ''' ContentTyp. Every entry must therefore be a ContentTyp, or the cast fails when the list
        ''' is enumerated.
        ''' </summary>
        Private _visibleAppointmentTypeValues As New List(Of Object) _
            From {ContentTyp.Goal, ContentTyp.Chapter, ContentTyp.UserStory}
        Public Property VisibleAppointmentTypeValues As List(Of Object)
            Get
                Return _visibleAppointmentTypeValues
            End Get
            Set(value As List(Of Object))
                ' Only assigning a different list instance triggers a reload. Adding to or
                ' removing from the current list in place raises nothing and loads nothing.
                If Not Object.Equals(_visibleAppointmentTypeValues, value) Then
                    _visibleAppointmentTypeValues = value
                    OnPropertyChanged(NameOf(VisibleAppointmentTypeValues))
                    OnPropertyChanged(NameOf(VisibleAppointmentTypes))
                    TryLoadAppointments()
                End If

            End Set
        End Property
        Public ReadOnly Property VisibleAppointmentTypes As IEnumerable(Of ContentTyp)
            Get
                ' Cast is lazy and keeps list order, so this order decides the order of the
                ' appointment groups in GetAppointments.
                Return _visibleAppointmentTypeValues.Cast(Of ContentTyp)
            End Get
        End Property


        Private Sub HandleRoadmapContentChanged(sender As Object, e As EventArgs)

            TryLoadAppointments()
        End Sub
        Private Sub TryLoadAppointments()
            If _roadmapContent IsNot Nothing Then
                Appointments = New ObservableCollection(Of AppointmentBase)(GetAppointments)
            End If
        End Sub

        Private Function GetAppointments() As IEnumerable(Of AppointmentBase)
            If _roadmapContent Is Nothing Then
                Return {}
            End If

            Dim result As New List(Of AppointmentBase)
            ' A type listed twice yields its appointments twice. An empty list produces an empty
            ' result.
            For Each appointmentType In VisibleAppointmentTypes
                Select Case appointmentType
                    Case ContentTyp.Goal
                        If _roadmapContent?.Goals IsNot Nothing Then
                            For Each goal In _roadmapContent.Goals
                                ' If no content item has this Id, matchingItem is Nothing and is
                                ' passed to Create as it is. ContentItems itself is not checked
                                ' for Nothing.
                                Dim matchingItem = _roadmapContent.ContentItems.FirstOrDefault(Function(c) c.Id = goal.Id)
                                Dim newGoalAppointment = GoalAppointment.Create(goal, matchingItem)
                                CheckAppointment(newGoalAppointment)
                                result.Add(newGoalAppointment)
                            Next

                        End If
                    Case ContentTyp.Chapter
                        If _roadmapContent?.Chapters IsNot Nothing Then
                            For Each chapter In _roadmapContent.Chapters
                                Dim matchingItem = _roadmapContent.ContentItems.FirstOrDefault(Function(c) c.Id = chapter.Id)
                                Dim newChapterAppointment = ChapterAppointment.Create(chapter, matchingItem)
                                CheckAppointment(newChapterAppointment)
                                result.Add(newChapterAppointment)
                            Next

                        End If
                    Case ContentTyp.UserStory
                        If _roadmapContent?.Stories IsNot Nothing Then
                            For Each story In _roadmapContent.Stories
                                Dim matchingItem = _roadmapContent.ContentItems.FirstOrDefault(Function(c) c.Id = story.Id)
                                Dim newUserStoryAppointment = UserStoryAppointment.Create(story, matchingItem)
                                CheckAppointment(newUserStoryAppointment)
                                result.Add(newUserStoryAppointment)
                            Next

                        End If

                End Select
            Next
            Return result
        End Function

        ''' <summary>
        ''' Fixes only the case where both dates exist and the end is earlier than the start. For
        ''' example, start on day 10 and end on day 8 becomes end on day 11, flagged as
        ''' TimeRangeCorrupted. An end equal to the start is kept, and a missing date leaves the
        ''' appointment untouched.
        ''' </summary>
        Private Sub CheckAppointment(appointment As AppointmentBase)
            If appointment.EndDate.HasValue Then
                If appointment.StartDate.HasValue Then
                    If appointment.EndDate.Value < appointment.StartDate.Value Then
                        appointment.EndDate = appointment.StartDate.Value.AddDays(1)
                        appointment.TimeRangeCorrupted = True
                    End If
                End If
            End If

        End Sub
    End Class
End Namespace
