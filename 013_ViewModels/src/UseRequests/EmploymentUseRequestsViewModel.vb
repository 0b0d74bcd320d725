Option Strict On
Option Explicit On

Imports HumanResourcesEnums
Imports Models
Imports Models.Common.Collections
Imports Models.UseRequests
Imports ViewModels.Services
Imports ViewModels.Solrotro

Namespace UseRequests

    ''' <summary>
    ''' Lists the signed-in employee's use requests and loads the conversation of the selected one.
    ''' Votes are written through the repository and then handed to the auto-save of the base class.
    ''' </summary>
    Public Class EmploymentUseRequestsViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Aktenposteingänge (z.B. Telefonnotizen)
        ''' </summary>
        Public ReadOnly Property Posts As UseRequestPostsConversationViewModel

        ''' <summary>
        ''' Creates a new instance of the <see cref="EmploymentUseRequestsViewModel"/> class.
        ''' </summary>
        ''' <param name="repository">The repository for accessing and managing data.</param>
        ''' <param name="viewmodelsFactory">The view models factory.</param>
        ''' <param name="services">The services factory.</param>
        Public Sub New(repository As IUseRequestsRepository, viewmodelsFactory As ISolrotroViewModelsFactory, Optional services As IServicesFactory = Nothing)
            _repository = Me.ArgumentNull(repository, Nothing, ".ctor")
            ServicesFactory = services

            ' The conversation view model gets this method as its vote callback, so votes cast
            ' there pass the same checks.
            Me._Posts = viewmodelsFactory?.GetUseRequestPostsConversationViewModel(AddressOf Me.SetVoteForSelectedUseRequest)
            Me.Posts?.AddListener(Me)   'verhindert, dass TaskViewModel selbst in den ChildViewModels steht
        End Sub

        Private _useRequests As New ObservableCollection(Of EmploymentUseRequest)

        Public Property UseRequests As ObservableCollection(Of EmploymentUseRequest)
            Get
                Return _useRequests
            End Get
            Set
                If Object.Equals(_useRequests, Value) Then Return
                _useRequests = Value
                OnPropertyChanged(NameOf(UseRequests))
            End Set
        End Property

        ''' <summary>
        ''' Occurs when the selected use request is changed after control are initializing
        ''' </summary>
        Public Event SelectedUseRequestChanged(sender As Object, request As EmploymentUseRequest)

        ''' <summary>
        ''' Raises the <see cref="SelectedUseRequestChanged"/> event.
        ''' </summary>
        ''' <param name="request">The new request.</param>
        Private Sub OnSelectedUseRequestChanged(request As EmploymentUseRequest)
            RaiseEvent SelectedUseRequestChanged(Me, request)
        End Sub

        Private _selectedUseRequest As EmploymentUseRequest

        ''' <summary>
        ''' Gets or sets the selected use request.
        ''' </summary>
        Public Property SelectedUseRequest As EmploymentUseRequest
            Get
                Return _selectedUseRequest
            End Get
            Set
                ' Reassigning the same request does not reload its conversation or raise the event
                ' again.
                If Object.Equals(_selectedUseRequest, Value) Then Return
                _selectedUseRequest = Value
                OnPropertyChanged(NameOf(SelectedUseRequest))
                OnPropertyChanged(NameOf(IsUseRequestSelected))
                OnPropertyChanged(NameOf(CanSetVote))

                ' This is an Async Sub and is not awaited, so the event below fires before the
                ' conversation has finished loading.
                TryLoadRequestConversation()
                OnSelectedUseRequestChanged(Value)
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether is use request selected.
        ''' </summary>
        Public ReadOnly Property IsUseRequestSelected As Boolean
            Get
                Return (_selectedUseRequest IsNot Nothing)
            End Get
        End Property
        Private ReadOnly _repository As IUseRequestsRepository

        ''' <summary>
        ''' Gets the list of use request
        ''' </summary>
        Private Function GetUseRequests(employmentId As Guid) As ObservableCollection(Of EmploymentUseRequest)
            Dim uRequests = _repository.GetEmploymentUseRequests(employmentId)

            Return New ObservableCollection(Of EmploymentUseRequest)(uRequests)
        End Function

        ''' <summary>
        ''' Gets the current user can make a vote on the selected use request
        ''' </summary>
        Public ReadOnly Property CanSetVote As Boolean
            Get
                ' Votes are accepted only while the request is still in the Anfrage state.
                Return IsUseRequestSelected AndAlso (_selectedUseRequest.UseAcquisitionState = EinsatzübernahmeStatus.Anfrage)
            End Get
        End Property

        ''' <summary>
        ''' Set a vote for an employment use request.
        ''' </summary>
        ''' <param name="vote">
        ''' The vote.
        ''' <example>
        '''     1 = yes
        '''     2 = no
        '''</example>
        ''' </param>
        Public Sub SetVoteForSelectedUseRequest(ByVal vote As Integer, ByVal post As Models.UseRequests.UseRequestPost)
            Try
                ' Checked again here because the conversation can call back at any time.
                If Not CanSetVote Then
                    Return
                End If
                ' Values of 20 or more are dropped without saving.
                If vote >= 20 Then
                    Return
                End If
                _repository.SetEmploymentUseRequestVote(_selectedUseRequest, CType(vote, EmploymentUseRequestVote), post)
                HasChanges = True
                OnSaveChanges()

                ' Raised again because the repository call may have changed the request's state.
                OnPropertyChanged(NameOf(CanSetVote))
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorSetEmploymentUseRequestVote)
            End Try
        End Sub

        ''' <summary>
        ''' Get Use Request to list.
        ''' </summary>
        Public Async Function LoadEmploymentUseRequests() As Task
            Try
                ' The Finally block decrements this counter even when the method returns early
                ' below.
                BusyOperations += 1

                ' This is Nothing when no services were passed or no employment id is available,
                ' and then the list stays unchanged.
                Dim empId = ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentId()

                If (empId Is Nothing) Then
                    Return
                End If

                ' The query runs in a task, and the whole collection is replaced, which raises one
                ' change notification.
                UseRequests = Await Task.Factory.StartNew(Function() GetUseRequests(empId.Value))

            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingUseRequests)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Attempts to load the conversation for the selected use request.
        ''' </summary>
        Private Async Sub TryLoadRequestConversation()
            ' Every exception must be caught here, because an Async Sub gives its caller nothing
            ' to observe failures with.
            Try
                BusyOperations += 1

                ' Clearing the selection loads nothing.
                If (IsUseRequestSelected) AndAlso Posts IsNot Nothing Then
                    Await Posts?.LoadRequestConversationAsync(_selectedUseRequest.RequestPostId)
                End If
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingUseRequests)
            Finally
                BusyOperations -= 1
            End Try
        End Sub

    End Class

End Namespace
