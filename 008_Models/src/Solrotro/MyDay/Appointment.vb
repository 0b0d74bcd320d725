' Wraps one of five kinds of source record (task, list meeting, service trip, meeting alternative,
' use request) behind a shared Id, title, start and end. Typ chooses which source property the
' derived members read; each constructor sets Id, Typ and the matching property together. The date
' setters write through to the wrapped meeting, task or service trip and then raise that kind's
' change event so listeners can react. Alternatives and use requests ignore date writes. Getters
' fall back to today when the source is missing.
Imports Models.MeetingManagement
Imports Models.ServiceTrips
Imports Models.TaskManagement
Imports Models.UseRequests


Namespace Solrotro.MyDay
    Public Class Appointment

        ''' <summary>
        ''' The value of Typ decides which of the source properties below is read; each typed
        ''' constructor fills only the matching one.
        ''' </summary>
        Public Enum AppointmentTyp
            Task
            Meeting
            ServiceTrip
            Alternative
            UseRequest
        End Enum


        Public Property Id As Guid
        Public Property Typ As AppointmentTyp
        ''' <summary>
        ''' A missing source record yields Nothing, except for use requests, where the interpolation
        ''' still gives "/". The enum name is returned only when Typ is outside the five cases.
        ''' </summary>
        Public ReadOnly Property Titel As String
            Get
                Select Case Typ
                    Case AppointmentTyp.Meeting
                        Return Meeting?.Title
                    Case AppointmentTyp.Task
                        Return Task?.Name
                    Case AppointmentTyp.ServiceTrip
                        Return ServiceTrip?.Name
                    Case AppointmentTyp.Alternative
                        Return Alternative?.MeetingName
                    Case AppointmentTyp.UseRequest
                        Return $"{UseRequest?.PlanWorkplaceShortName}/{UseRequest?.PlanActivityShortName}"
                End Select
                Return Typ.ToString
            End Get
        End Property
        ''' <summary>
        ''' When the record for Typ is Nothing, or its field is empty, the getter returns today's
        ''' date at midnight instead of Date.MinValue.
        ''' </summary>
        Public Property StartDate As Date
            Get
                Select Case Typ
                    Case AppointmentTyp.Meeting
                        Return If(Meeting?.StartTime, DateTime.Today)
                    Case AppointmentTyp.Task
                        Return If(Task?.PlannedStart, DateTime.Today)
                    Case AppointmentTyp.ServiceTrip
                        Return If(ServiceTrip?.StartTimePlan, Date.Today)
                    Case AppointmentTyp.Alternative
                        Return If(Alternative?.Day, Date.Today)
                    Case AppointmentTyp.UseRequest
                        Return If(UseRequest?.PlanFrom, Date.Today)
                End Select
                Return DateTime.Today
            End Get
            Set(ByVal value As Date)
                Select Case Typ
                    Case AppointmentTyp.Meeting
                        ' The equality check skips both the write and the event when the time is
                        ' unchanged, so setting the same value again raises no MeetingChanged.
                        If Meeting Is Nothing OrElse Object.Equals(Meeting.StartTime, value) Then Return
                        Meeting.StartTime = value
                        OnMeetingChanged()
                    Case AppointmentTyp.Task
                        If Task Is Nothing OrElse Object.Equals(Task.PlannedStart, value) Then Return
                        Task.PlannedStart = value
                        OnTaskChanged()
                    Case AppointmentTyp.ServiceTrip
                        If ServiceTrip Is Nothing OrElse Object.Equals(ServiceTrip.StartTimePlan, value) Then Return
                        ServiceTrip.StartTimePlan = value
                        OnServiceTripChanged()
                    ' Alternatives and use requests are read-only here: assigning a date to them
                    ' changes nothing and raises no event.
                    Case AppointmentTyp.Alternative
                    Case AppointmentTyp.UseRequest
                End Select
            End Set
        End Property
        ''' <summary>
        ''' Mirrors StartDate using the end fields: EndTime, PlannedEnd, DestinationTimePlan,
        ''' EndDate and PlanUntil.
        ''' </summary>
        Public Property EndDate As Date
            Get
                Select Case Typ
                    Case AppointmentTyp.Meeting
                        Return If(Meeting?.EndTime, DateTime.Today)
                    Case AppointmentTyp.Task
                        Return If(Task?.PlannedEnd, DateTime.Today)
                    Case AppointmentTyp.ServiceTrip
                        Return If(ServiceTrip?.DestinationTimePlan, Date.Today)
                    Case AppointmentTyp.Alternative
                        Return If(Alternative?.EndDate, Date.Today)
                    Case AppointmentTyp.UseRequest
                        Return If(UseRequest?.PlanUntil, Date.Today)
                End Select
                Return DateTime.Today
            End Get
            Set(ByVal value As Date)
                Select Case Typ
                    Case AppointmentTyp.Meeting
                        If Meeting Is Nothing OrElse Object.Equals(Meeting.EndTime, value) Then Return
                        Meeting.EndTime = value
                        OnMeetingChanged()
                    Case AppointmentTyp.Task
                        If Task Is Nothing OrElse Object.Equals(Task.PlannedEnd, value) Then Return
                        Task.PlannedEnd = value
                        OnTaskChanged()
                    Case AppointmentTyp.ServiceTrip
                        If ServiceTrip Is Nothing OrElse Object.Equals(ServiceTrip.DestinationTimePlan, value) Then Return
                        ServiceTrip.DestinationTimePlan = value
                        OnServiceTripChanged()
                    Case AppointmentTyp.Alternative
                    Case AppointmentTyp.UseRequest
                End Select
            End Set
        End Property

#Region "Task"
        Public Event TaskChanged(ByVal sender As Object, ByVal task As TaskData)
        Private Sub OnTaskChanged()
            ' The Typ guard means a Task attached to an appointment of another type never raises
            ' TaskChanged.
            If Typ <> AppointmentTyp.Task Then Return
            RaiseEvent TaskChanged(Me, Task)
        End Sub
        Public Property Task As TaskData


#End Region
#Region "Meeting"
        Public Event MeetingChanged(ByVal sender As Object, ByVal meeting As ListMeeting)
        Private Sub OnMeetingChanged()
            ' Same guard as the task handler: MeetingChanged fires only for appointments of type
            ' Meeting.
            If Typ <> AppointmentTyp.Meeting Then Return
            RaiseEvent MeetingChanged(Me, Meeting)
        End Sub
        Public Property Meeting As ListMeeting

#End Region

#Region "ServiceTrip "
        Public Event ServiceTripChanged(ByVal sender As Object, ByVal serviceTrip As ServiceTrip)
        ''' <summary>
        ''' This handler has no Typ check. It is reached only from the ServiceTrip branches of the
        ''' date setters.
        ''' </summary>
        Private Sub OnServiceTripChanged()
            RaiseEvent ServiceTripChanged(Me, ServiceTrip)
        End Sub
        Public Property ServiceTrip As ServiceTrip

#End Region
        Public Property Alternative As MeetingAlternative
        Public Property UseRequest As EmploymentUseRequest
        ''' <summary>
        ''' Each Create overload forwards to the matching constructor, so the compile-time type of
        ''' the argument decides Typ.
        ''' </summary>
        Public Shared Function Create(ByVal task As TaskData) As Appointment
            Return New Appointment(task)
        End Function
        Public Shared Function Create(ByVal meeting As ListMeeting) As Appointment
            Return New Appointment(meeting)
        End Function
        Public Shared Function Create(ByVal serviceTrip As ServiceTrip) As Appointment
            Return New Appointment(serviceTrip)
        End Function
        Public Shared Function Create(ByVal alternative As MeetingAlternative) As Appointment
            Return New Appointment(alternative)
        End Function
        Public Shared Function Create(ByVal useRequest As EmploymentUseRequest) As Appointment
            Return New Appointment(useRequest)
        End Function
        ''' <summary>
        ''' Typ stays at its default, Task, while Task is Nothing. The dates then read as today and
        ''' the title as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Each typed constructor dereferences its argument to copy the record's identifier into
        ''' Id, so passing Nothing fails here.
        ''' </summary>
        Public Sub New(ByVal task As TaskData)
            Id = task.TaskUID
            Typ = AppointmentTyp.Task
            Me.Task = task
        End Sub
        Public Sub New(ByVal meeting As ListMeeting)
            Id = meeting.MeetingUID
            Typ = AppointmentTyp.Meeting
            Me.Meeting = meeting
        End Sub
        Public Sub New(ByVal serviceTrip As ServiceTrip)
            Id = serviceTrip.TripUID
            Typ = AppointmentTyp.ServiceTrip
            Me.ServiceTrip = serviceTrip
        End Sub
        Public Sub New(ByVal alternative As MeetingAlternative)
            Id = alternative.AlternativeUID
            Typ = AppointmentTyp.Alternative
            Me.Alternative = alternative
        End Sub

        Public Sub New(ByVal useRequest As EmploymentUseRequest)
            ' For use requests, Id comes from UseAcquisitionId.
            Id = useRequest.UseAcquisitionId
            Typ = AppointmentTyp.UseRequest
            Me.UseRequest = useRequest
        End Sub

    End Class
End Namespace
