' Drives a time-clock screen for one employment. LoadDataAsync fetches the employment and its
' current stamping state from the repository. The four Stamp methods send a work or break action
' and then replace that state with a fresh reload. StampInfo is the shared state that every
' display and CanStamp property reads, so its setter raises change notifications for all of them
' at once. Each async method checks its CanStamp guard, sets IsBusy and runs the repository work
' inside a task. It then reports success through the notification service or passes failures to
' the optional exception handler. Stamping and SelectAssignment do nothing until StampInfo holds a
' value, normally set by LoadDataAsync.
Imports ViewModels.Services
Imports ViewModels.Stamping
Imports ViewModels.Stamping.Commands
Imports Models.Stamping
Imports Models.Organization
Imports Models.Employees

Namespace Stamping
    Partial Public Class StampingViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Only the repository is checked here. The exception handler and the assignment command
        ''' are later used behind null checks, so they may be left out.
        ''' </summary>
        Public Sub New(repository As IStampingRepository,
                       exceptionHandler As IExceptionHandler,
                       notifyService As IUserNotificationService(Of Operations),
                       businesses As IEnumerable(Of Guid),
                       departments As IEnumerable(Of Guid),
                       userUID As Guid,
                       terminalUID As Guid,
                       Optional defaultWorkplace As Guid? = Nothing,
                       Optional defaultActivity As Guid? = Nothing,
                       Optional selectAssignmentCommand As ISelectStampingAssignmentsCommand = Nothing)

            If repository Is Nothing Then
                Throw New ArgumentNullException("repository")
            End If
            Me._repository = repository
            Me._exceptionHandler = exceptionHandler
            Me._notifyService = notifyService
            Me._userUID = userUID
            Me._terminalUID = terminalUID
            ' Null filter sequences become empty arrays, so the repository receives a sequence
            ' rather than Nothing on every load and reload.
            Me._filterBusinesses = If(businesses, New Guid() {})
            Me._filterDepartments = If(departments, New Guid() {})
            ' When given, these override the employment's own default workplace and activity on
            ' every load and reload.
            Me._defaultActivity = defaultActivity
            Me._defaultWorkplace = defaultWorkplace
            Me._selectAssignmentCommand = selectAssignmentCommand

        End Sub

#Region " private attribs "
        Private _repository As IStampingRepository
        Private _exceptionHandler As IExceptionHandler
        Private _notifyService As IUserNotificationService(Of Operations)

        ''' <summary>
        ''' _employment supplies the UID and fallback defaults for reloads after stamping.
        ''' _stampInfo holds the current state and the IDs that each stamping request is built from.
        ''' </summary>
        Private _employment As Employment
        Private _stampInfo As StampData
        ''' <summary>
        ''' Fixed at construction and copied into every stamping request.
        ''' </summary>
        Private _terminalUID As Guid
        Private _userUID As Guid
        Private _selectAssignmentCommand As ISelectStampingAssignmentsCommand

        Private _filterBusinesses As IEnumerable(Of Guid)
        Private _filterDepartments As IEnumerable(Of Guid)
        Private _defaultWorkplace As Guid?
        Private _defaultActivity As Guid?

#End Region

#Region " public attribs "

        Public Property Employment As Employment
            Get
                Return Me._employment
            End Get
            Set(value As Employment)
                ' Setting the same instance again raises nothing. Otherwise the photo and name
                ' properties are notified too, because they read this field.
                If Not Object.Equals(Me._employment, value) Then
                    Me._employment = value
                    OnPropertyChanged("Employment")
                    OnPropertyChanged("EmploymentFoto")
                    OnPropertyChanged("EmploymentName")
                End If
            End Set
        End Property

        Public ReadOnly Property EmploymentFoto As Byte()
            Get
                Return Me._employment?.EmployeeFoto
            End Get
        End Property

        Public ReadOnly Property EmploymentName As String
            Get
                Return Me._employment?.EmployeeName
            End Get
        End Property

        Public Property StampInfo As StampData
            Get
                Return Me._stampInfo
            End Get
            Set(value As StampData)
                ' Replacing the object is how a stamp or load publishes new state, so every
                ' property computed from _stampInfo is raised here. BreakUntilNow and WorkUntilNow
                ' are recomputed only when read, so this notification is what refreshes them.
                If Not Object.Equals(Me._stampInfo, value) Then
                    Me._stampInfo = value
                    OnPropertyChanged("StampInfo")
                    OnPropertyChanged("ActivityName")
                    OnPropertyChanged("BreakStart")
                    OnPropertyChanged("BreakUntilNow")
                    OnPropertyChanged("BusinessName")
                    OnPropertyChanged("CanStampBreakEnd")
                    OnPropertyChanged("CanStampBreakStart")
                    OnPropertyChanged("CanStampWorkEnd")
                    OnPropertyChanged("CanStampWorkStart")
                    OnPropertyChanged("DepartmentName")
                    OnPropertyChanged("PlanEnd")
                    OnPropertyChanged("PlanHours")
                    OnPropertyChanged("PlanStart")
                    OnPropertyChanged("WorkplaceName")
                    OnPropertyChanged("WorkStart")
                    OnPropertyChanged("WorkUntilNow")
                End If
            End Set
        End Property

        Public ReadOnly Property ActivityName As String
            Get
                Return Me._stampInfo?.Activity?.Name
            End Get
        End Property

        Public ReadOnly Property BreakStart As DateTime?
            Get
                Return Me._stampInfo?.BreakStartedAt
            End Get
        End Property

        Public ReadOnly Property BreakUntilNow As Double
            Get
                ' Gives the elapsed hours since the break began, rounded to two decimals. A break
                ' started 20 minutes ago gives 0.333…, which rounds to 0.33. With no break or no
                ' StampInfo the result is 0.
                Return If(Me._stampInfo?.BreakStartedAt Is Nothing, 0, Math.Round((DateTime.Now - Me._stampInfo.BreakStartedAt.Value).TotalHours, 2))
            End Get
        End Property

        Public ReadOnly Property BusinessName As String
            Get
                Return Me._stampInfo?.BusinessName
            End Get
        End Property

        Public ReadOnly Property CanStampBreakEnd As Boolean
            Get
                ' A break can be ended only when the state offers BreakEnd and a TimeUID is
                ' present. A missing StampInfo makes both If expressions False.
                Return If(Me._stampInfo?.HasAction(StampingActions.BreakEnd), False) AndAlso If(Me._stampInfo?.TimeUID.HasValue, False)
            End Get
        End Property

        Public ReadOnly Property CanStampBreakStart As Boolean
            Get
                ' The null-conditional makes the first operand False when StampInfo is Nothing.
                ' AndAlso then skips the direct TimeUID access, so that access only runs on a
                ' loaded StampInfo.
                Return If(Me._stampInfo?.HasAction(StampingActions.BreakStart), False) AndAlso Me._stampInfo.TimeUID.HasValue
            End Get
        End Property

        Public ReadOnly Property CanStampWorkEnd As Boolean
            Get
                Return If(Me._stampInfo?.HasAction(StampingActions.WorkEnd), False) AndAlso Me._stampInfo.TimeUID.HasValue
            End Get
        End Property

        Public ReadOnly Property CanStampWorkStart As Boolean
            Get
                ' Unlike the other three actions, WorkStart does not require a TimeUID.
                Return If(Me._stampInfo?.HasAction(StampingActions.WorkStart), False)
            End Get
        End Property

        Public ReadOnly Property DepartmentName As String
            Get
                Return Me._stampInfo?.DepartmentName
            End Get
        End Property

        Public ReadOnly Property PlanEnd As DateTime?
            Get
                Return Me._stampInfo?.PlanEnd
            End Get
        End Property
        Public ReadOnly Property PlanHours As Double
            Get
                ' Returns 0.0 when StampInfo is Nothing.
                Return If(Me._stampInfo?.PlanHours, 0.0)
            End Get
        End Property

        Public ReadOnly Property PlanStart As DateTime?
            Get
                Return Me._stampInfo?.PlanStart
            End Get
        End Property

        Public ReadOnly Property WorkplaceName As String
            Get
                Return Me._stampInfo?.WorkplaceName
            End Get
        End Property

        Public ReadOnly Property WorkStart As DateTime?
            Get
                Return Me._stampInfo?.WorkStartedAt
            End Get
        End Property

        Public ReadOnly Property WorkUntilNow As Double
            Get
                ' Uses the same rounding as BreakUntilNow. Work started 8 hours 15 minutes ago
                ' gives 8.25.
                Return If(Me._stampInfo?.WorkStartedAt Is Nothing, 0, Math.Round((DateTime.Now - Me._stampInfo.WorkStartedAt.Value).TotalHours, 2))
            End Get
        End Property

#End Region

#Region " private methods "

        ''' <summary>
        ''' Builds the request from the current StampInfo plus the terminal and user this view model
        ''' was created with, then sends it. It reloads instead of patching locally, so the returned
        ''' StampData is what the repository reports after the action. Callers guard with CanStamp,
        ''' which ensures _stampInfo is set, and the reload also needs _employment.
        ''' </summary>
        Private Function PerformStampingAction(action As StampingActions) As StampData
            ' A missing activity is sent as Guid.Empty. ParentTimeUID is filled only for
            ' BreakStart, carrying the current TimeUID, and is Nothing for the other actions.
            Dim information As New StampingInformation With
            {
                .Action = action,
                .ActivityUID = If(Me._stampInfo.Activity?.ActivityUID, Guid.Empty),
                .EmploymentUID = Me._stampInfo.EmploymentUID,
                .ParentTimeUID = If(action = StampingActions.BreakStart, Me._stampInfo.TimeUID, Nothing),
                .PlanUID = Me._stampInfo.PlanUID,
                .State = 99,
                .TerminalUID = Me._terminalUID,
                .TimeUID = Me._stampInfo.TimeUID,
                .UserUID = Me._userUID,
                .WorkplaceUID = Me._stampInfo.WorkplaceUID
            }

            ' The reload runs only after this call returns. If it throws, the exception reaches
            ' the caller's Catch and StampInfo keeps its old value.
            Me._repository.PerformStampingAction(information)
            ' This reload uses the constructor defaults when given, otherwise the employment's
            ' default workplace and activity.
            Return Me._repository.GetStampingInformation(Me._employment.EmploymentUID, DateTime.Now, 4,
                                                         Me._filterBusinesses, Me._filterDepartments,
                                                         If(Me._defaultWorkplace, Me._employment.DefaultWorkplace),
                                                         If(Me._defaultActivity, Me._employment.DefaultActivity))
        End Function

        ''' <summary>
        ''' Takes an assignment from the command and writes its activity, business, department and
        ''' workplace straight into the existing StampInfo object, so the next stamping request uses
        ''' these IDs. Because the object is changed rather than replaced, the StampInfo setter does
        ''' not fire, and only the four name properties are raised here. Does nothing without a
        ''' command, without StampInfo, or when the command returns Nothing.
        ''' </summary>
        Public Sub SelectAssignment()
            If Me._selectAssignmentCommand IsNot Nothing AndAlso Not Me._stampInfo Is Nothing Then
                Dim assignment As AssignmentData = Me._selectAssignmentCommand.GetAssignment()
                If Not assignment Is Nothing Then
                    Me._stampInfo.Activity =
                    New Models.Organization.Activity() With {.ActivityUID = assignment.ActivityUID, .Name = assignment.ActivityName}
                    Me._stampInfo.BusinessName = assignment.BusinessName
                    Me._stampInfo.BusinessUID = assignment.BusinessUID
                    Me._stampInfo.DepartmentName = assignment.DepartmentName
                    Me._stampInfo.DepartmentUID = assignment.DepartmentUID
                    Me._stampInfo.WorkplaceName = assignment.WorkplaceName
                    Me._stampInfo.WorkplaceUID = assignment.WorkplaceUID
                    OnPropertyChanged("ActivityName")
                    OnPropertyChanged("BusinessName")
                    OnPropertyChanged("DepartmentName")
                    OnPropertyChanged("WorkplaceName")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs inside a task started by LoadDataAsync. Stamping state is requested only when the
        ''' employment exists. An unknown UID therefore yields (Nothing, Nothing), which clears both
        ''' properties and disables every stamp action.
        ''' </summary>
        Private Function GetInformation(employmentUID As Guid) As Tuple(Of Employment, StampData)
            Dim employmentInfo As Employment = Me._repository.GetEmploymentInfo(employmentUID)
            Dim stampResult As StampData = Nothing

            If employmentInfo IsNot Nothing Then
                stampResult = Me._repository.GetStampingInformation(employmentUID, DateTime.Now, 4, Me._filterBusinesses, Me._filterDepartments, If(Me._defaultWorkplace, employmentInfo.DefaultWorkplace), If(Me._defaultActivity, employmentInfo.DefaultActivity))
            End If
            Return New Tuple(Of Employment, StampData)(employmentInfo, stampResult)
        End Function
#End Region

#Region " async part "
        ''' <summary>
        ''' Key passed to the notification service. All four stamp methods use StampingDone.
        ''' </summary>
        Public Enum Operations
            StampingDone
        End Enum

        ''' <summary>
        ''' All four stamp methods follow this pattern. The guard turns a call while the action is
        ''' unavailable into a silent no-op. IsBusy is set before the work and reset in Finally
        ''' whatever happens. StartNew moves the blocking repository calls into a task, and the
        ''' Await resumes on the captured context, where StampInfo is assigned and the notification
        ''' shown. On an exception StampInfo keeps its previous value, and with no exception handler
        ''' supplied the error is swallowed.
        ''' </summary>
        Public Async Function StampBreakEnd() As Task
            If Me.CanStampBreakEnd Then
                Try
                    Me.IsBusy = True
                    Me.StampInfo = Await Task.Factory.StartNew(Function() Me.PerformStampingAction(StampingActions.BreakEnd))
                    ' The notification comes after the StampInfo update. An exception from the
                    ' notifier is therefore handled after the new state is already in place.
                    Me._notifyService.ShowNotification(Operations.StampingDone, "Pause beendet.", "Pause beendet")
                Catch ex As Exception
                    Me._exceptionHandler?.HandleException("Fehler beim Beenden der Pause", ex, "StampBreakEnd")
                Finally
                    Me.IsBusy = False
                End Try
            End If
        End Function

        Public Async Function StampBreakStart() As Task
            If Me.CanStampBreakStart Then
                Try
                    Me.IsBusy = True
                    ' This request carries the current TimeUID as its ParentTimeUID (see
                    ' PerformStampingAction).
                    Me.StampInfo = Await Task.Factory.StartNew(Function() Me.PerformStampingAction(StampingActions.BreakStart))
                    Me._notifyService.ShowNotification(Operations.StampingDone, "Pause begonnen.", "Pause begonnen")
                Catch ex As Exception
                    Me._exceptionHandler?.HandleException("Fehler beim Beginnen der Pause", ex, "StampBreakStart")
                Finally
                    Me.IsBusy = False
                End Try
            End If
        End Function

        Public Async Function StampWorkEnd() As Task
            If Me.CanStampWorkEnd Then
                Try
                    Me.IsBusy = True
                    ' After WorkEnd the reloaded state decides which actions are offered next, so
                    ' the CanStamp properties follow the repository, not this method.
                    Me.StampInfo = Await Task.Factory.StartNew(Function() Me.PerformStampingAction(StampingActions.WorkEnd))
                    Me._notifyService.ShowNotification(Operations.StampingDone, "Erfolgreich ausgestempelt.", "Erfolgreich ausgestempelt")
                Catch ex As Exception
                    Me._exceptionHandler?.HandleException("Fehler beim Beenden der Arbeitszeit", ex, "StampWorkEnd")
                Finally
                    Me.IsBusy = False
                End Try
            End If
        End Function

        Public Async Function StampWorkStart() As Task
            If Me.CanStampWorkStart Then
                Try
                    Me.IsBusy = True
                    Me.StampInfo = Await Task.Factory.StartNew(Function() Me.PerformStampingAction(StampingActions.WorkStart))
                    Me._notifyService.ShowNotification(Operations.StampingDone, "Erfolgreich eingestempelt.", "Erfolgreich eingestempelt")
                Catch ex As Exception
                    Me._exceptionHandler?.HandleException("Fehler beim Beginnen der Arbeitszeit", ex, "StampWorkStart")
                Finally
                    Me.IsBusy = False
                End Try
            End If
        End Function

        ''' <summary>
        ''' Guid.Empty is ignored and leaves the current Employment and StampInfo untouched.
        ''' </summary>
        Public Async Function LoadDataAsync(employmentUID As Guid) As Task
            If employmentUID <> Guid.Empty Then
                Dim result As Tuple(Of Employment, StampData)

                Try

                    Me.IsBusy = True

                    result = Await Task.Factory.StartNew(Function() Me.GetInformation(employmentUID))
                    ' Employment is assigned before StampInfo, so a view reacting to StampInfo
                    ' already sees the matching employee. If GetInformation throws, neither
                    ' property changes.
                    Me.Employment = result.Item1
                    Me.StampInfo = result.Item2

                Catch ex As Exception
                    Me._exceptionHandler?.HandleException("Fehler beim Ermitteln der Daten", ex, "LoadDataAsync")
                Finally
                    Me.IsBusy = False
                End Try
            End If
        End Function

#End Region

    End Class
End Namespace
