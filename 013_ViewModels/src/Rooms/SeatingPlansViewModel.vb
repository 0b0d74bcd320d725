' Edits a list of seating plans and keeps one plan selected for editing. LoadDataAsync builds the
' room list and the plans for those rooms on a background task, then publishes them through Rooms
' and SeatingPlans. The Plan* properties read and write through the selected plan. Each real
' change marks that plan as changed in the rooms unit of work and sets HasChanges.
' CreateNewSeatingPlan needs SeatingPlans to be assigned first, normally by LoadDataAsync.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports ExtensionMethods
Imports HumanResourcesEnums.Rooms
Imports Models.Rooms
Imports ViewModels.Common
Imports ViewModels.Services

Namespace Rooms
    Public Class SeatingPlansViewModel
        Inherits ViewModelBase

        Private ReadOnly _repository As IRoomsUnitOfWork
        Private ReadOnly _services As IServicesFactory

        Private ReadOnly _rtfTemplates As RtfTemplateViewModel
        Public ReadOnly Property RtfTemplates As RtfTemplateViewModel
            Get
                Return _rtfTemplates
            End Get
        End Property

        ''' <summary>
        ''' Rejects null dependencies. The command factory is used only to build the RTF template
        ''' view model and is not kept.
        ''' </summary>
        Public Sub New(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
            If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))
            _repository = repository
            _services = services

            _rtfTemplates = New RtfTemplateViewModel(services.GetExceptionHandler(),
                                                     services.GetLocalizationService(),
                                                     commands.GetGetRtfTemplatesCommand(),
                                                     commands.GetSaveRtfCommand(),
                                                     commands.GetLoadRtfCommand(),
                                                     commands.GetEditRtfCommand())
        End Sub

        ''' <summary>
        ''' Starts as an empty array, so Rooms is not Nothing before the first load.
        ''' </summary>
        Private _rooms As IList(Of Room) = New Room() {}

        Public Property Rooms As IList(Of Room)
            Get
                Return _rooms
            End Get
            Set(value As IList(Of Room))
                ' Equals compares the list objects, so assigning a different list with the same
                ' rooms still raises a notification.
                If Equals(_rooms, value) Then Return
                _rooms = value
                OnPropertyChanged()
            End Set
        End Property

        Private _seatingPlans As ObservableCollection(Of SeatingPlan)

        Public Property SeatingPlans As ObservableCollection(Of SeatingPlan)
            Get
                Return _seatingPlans
            End Get
            Set(value As ObservableCollection(Of SeatingPlan))
                If Equals(_seatingPlans, value) Then Return
                ' Keeps the selection from before the notification. Only if a handler of that
                ' notification changes the selection is it moved to the first plan of the new
                ' list, or cleared when the new list is Nothing.
                Dim old = _selectedSeatingPlan
                _seatingPlans = value
                OnPropertyChanged()
                If Not Equals(_selectedSeatingPlan, old) Then
                    SelectedSeatingPlan = If(value IsNot Nothing,
                                             value.FirstOrDefault,
                                             Nothing)
                End If
            End Set
        End Property

        Public Event SelectedPlanChanging()
        Private _selectedSeatingPlan As SeatingPlan

        Public Property SelectedSeatingPlan As SeatingPlan
            Get
                Return _selectedSeatingPlan
            End Get
            Set(value As SeatingPlan)
                If Equals(_selectedSeatingPlan, value) Then Return
                ' Raised before the field changes, so handlers still see the outgoing plan through
                ' the Plan* properties.
                RaiseEvent SelectedPlanChanging()
                _selectedSeatingPlan = value
                OnPropertyChanged()
                ' Every Plan* property reads through the selected plan, so each one is notified
                ' again when the selection changes.
                OnPropertyChanged(NameOf(PlanColor))
                OnPropertyChanged(NameOf(PlanDiagramData))
                OnPropertyChanged(NameOf(PlanName))
                OnPropertyChanged(NameOf(PlanNoteExternal))
                OnPropertyChanged(NameOf(PlanNoteInternal))
                OnPropertyChanged(NameOf(PlanRoomId))
                OnPropertyChanged(NameOf(PlanShortname))
                OnPropertyChanged(NameOf(PlanSortId))
                OnPropertyChanged(NameOf(IsSeatingPlanSelected))
            End Set
        End Property

        Public Property PlanColor As Integer
            Get
                ' Gives -1 when no plan is selected, which is the same value new plans are created
                ' with.
                Return If(_selectedSeatingPlan?.Color, -1)
            End Get
            Set(value As Integer)
                ' Like the other Plan* setters, this does nothing when no plan is selected or the
                ' value is unchanged, so no change is recorded.
                If _selectedSeatingPlan IsNot Nothing AndAlso _selectedSeatingPlan.Color <> value Then
                    _selectedSeatingPlan.Color = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanDiagramData As Byte()
            Get
                Return _selectedSeatingPlan?.DiagramData
            End Get
            Set(value As Byte())
                ' Equals on byte arrays compares references, so a new array with identical bytes
                ' still counts as a change.
                If _selectedSeatingPlan IsNot Nothing AndAlso Not Equals(_selectedSeatingPlan.DiagramData, value) Then
                    _selectedSeatingPlan.DiagramData = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanName As String
            Get
                Return _selectedSeatingPlan?.Name
            End Get
            Set(value As String)
                ' The value goes through GetCuttedString with 255 before it is compared, so
                ' equality is judged on the processed value.
                value = GetCuttedString(value, 255)
                If _selectedSeatingPlan IsNot Nothing AndAlso Not String.Equals(_selectedSeatingPlan.Name, value) Then
                    _selectedSeatingPlan.Name = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanNoteExternal As String
            Get
                Return _selectedSeatingPlan?.NoteExternal
            End Get
            Set(value As String)
                If _selectedSeatingPlan IsNot Nothing AndAlso Not String.Equals(_selectedSeatingPlan.NoteExternal, value) Then
                    _selectedSeatingPlan.NoteExternal = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanNoteInternal As String
            Get
                Return _selectedSeatingPlan?.NoteInternal
            End Get
            Set(value As String)
                If _selectedSeatingPlan IsNot Nothing AndAlso Not String.Equals(_selectedSeatingPlan.NoteInternal, value) Then
                    _selectedSeatingPlan.NoteInternal = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanRoomId As Guid
            Get
                ' A plan without a room reports Guid.Empty, which matches the Id of the synthetic
                ' first entry in Rooms.
                Return If(_selectedSeatingPlan?.RoomId, Guid.Empty)
            End Get
            Set(value As Guid)
                ' GetNullableGuid and IsDifferent compare the processed id with the plan's stored
                ' RoomId.
                Dim roomId = GetNullableGuid(value)
                If _selectedSeatingPlan IsNot Nothing AndAlso Me.IsDifferent(roomId, _selectedSeatingPlan.RoomId) Then
                    _selectedSeatingPlan.RoomId = roomId
                    ' Guid.Empty, or an id missing from Rooms, gives no room, so RoomName becomes
                    ' Nothing and RoomSortId becomes 0. Choosing the synthetic all-rooms entry
                    ' therefore clears the room and does not copy its name.
                    Dim room = If(value <> Guid.Empty,
                                  _rooms?.FirstOrDefault(Function(x) x.Id = value),
                                  Nothing)
                    _selectedSeatingPlan.RoomName = room?.Name
                    _selectedSeatingPlan.RoomSortId = If(room?.SortId, 0)
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanShortname As String
            Get
                Return _selectedSeatingPlan?.Shortname
            End Get
            Set(value As String)
                ' Processed with a limit argument of 10 before comparison, in the same way
                ' PlanName uses 255.
                value = GetCuttedString(value, 10)
                If _selectedSeatingPlan IsNot Nothing AndAlso Not String.Equals(_selectedSeatingPlan.Shortname, value) Then
                    _selectedSeatingPlan.Shortname = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public Property PlanSortId As Integer
            Get
                Return If(_selectedSeatingPlan?.SortId, 0)
            End Get
            Set(value As Integer)
                If _selectedSeatingPlan IsNot Nothing AndAlso _selectedSeatingPlan.SortId <> value Then
                    _selectedSeatingPlan.SortId = value
                    OnSeatingPlanChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsSeatingPlanSelected As Boolean
            Get
                Return _selectedSeatingPlan IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling setter's name, so a call from PlanSortId notifies
        ''' "PlanSortId". The unit of work and HasChanges are updated before that notification.
        ''' </summary>
        Private Sub OnSeatingPlanChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            _repository.SeatingPlans.MarkAsChanged(_selectedSeatingPlan)
            HasChanges = True
            OnPropertyChanged(propertyName)
        End Sub

        Public ReadOnly Property CanCreateSeatingPlan As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gives the new plan the next sort id and registers it with the unit of work. It is then
        ''' appended to the visible list and selected.
        ''' </summary>
        Public Sub CreateNewSeatingPlan()
            If Not CanCreateSeatingPlan Then Return

            ' With plans sorted 3 and 7 this gives 8; with an empty list it gives 1. If
            ' SeatingPlans is Nothing, the Count access throws.
            Dim sortId = If(_seatingPlans.Count <> 0,
                            _seatingPlans.Max(Function(x) x.SortId) + 1,
                            1)

            Dim plan As New SeatingPlan() With {
                .Color = -1,
                .CreatedAt = Date.Now,
                .CreatorUID = If(_services.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty),
                .Id = Guid.NewGuid,
                .Name = If(_services.GetLocalizationService()?.NewSeatingPlan, "New seating plan"),
                .RoomId = Nothing,
                .SortId = sortId,
                .Type = SeatingPlanTypes.Template
            }

            ' The plan is added to the unit of work before it is shown, so the edits that follow
            ' can be marked against a tracked plan.
            _repository.SeatingPlans.Add(plan)
            HasChanges = True

            _seatingPlans.Add(plan)
            ' Selecting the plan through the property raises SelectedPlanChanging and the Plan*
            ' notifications.
            SelectedSeatingPlan = plan
        End Sub

        ''' <summary>
        ''' Runs on a worker thread from LoadDataAsync. The plans are looked up by the ids of the
        ''' rooms that GetRooms returns.
        ''' </summary>
        Private Function GetData() As Tuple(Of IList(Of Room), ObservableCollection(Of SeatingPlan))
            Dim roomList = GetRooms()
            Dim plans = GetPlans(roomList.Select(Function(x) x.Id))

            Return New Tuple(Of IList(Of Room), ObservableCollection(Of SeatingPlan))(roomList, plans)
        End Function

        Private Function GetRooms() As IList(Of Room)
            Dim businesses = _services.GetFilterResolver()?.GetBusinesses()
            ' The first entry is synthetic, with Guid.Empty and the localized all-rooms text. Its
            ' id is also passed to GetRoomPlans.
            Dim roomList As New List(Of Room) From {
                New Room With {
                      .Id = Guid.Empty,
                      .Name = _services.GetLocalizationService()?.AllRooms
                    }
            }

            ' Rooms of the resolved businesses follow the synthetic entry, ordered by SortId and
            ' then by Name.
            roomList.AddRange(_repository.Rooms.GetBusinessRooms(businesses).
                              OrderBy(Function(room) room.SortId).
                              ThenBy(Function(room) room.Name))

            Return roomList
        End Function

        Private Function GetPlans(roomIds As IEnumerable(Of Guid)) As ObservableCollection(Of SeatingPlan)
            Dim plans As IList(Of SeatingPlan) = _repository.SeatingPlans.GetRoomPlans(roomIds)
            ' Orders plans by SortId and then by Name, the same way rooms are ordered.
            Dim sortedPlans = plans.OrderBy(Function(plan) plan.SortId).ThenBy(Function(plan) plan.Name)
            Return New ObservableCollection(Of SeatingPlan)(sortedPlans)
        End Function

        Public Async Function LoadDataAsync() As Task
            ' The counter is decremented in Finally, so it returns to its previous value even when
            ' loading fails.
            BusyOperations += 1
            Try
                ' GetData runs off the caller's thread, and the results are assigned after the
                ' await.
                Dim result = Await Task.Run(AddressOf GetData)
                ' Rooms is set before SeatingPlans, so room lookups in PlanRoomId work as soon as
                ' a plan is selected.
                Rooms = result.Item1
                SeatingPlans = result.Item2
                Await RtfTemplates.InitializeAsync()
            Catch ex As Exception
                ' Failures go to the exception handler with a localized message. If no handler is
                ' available, the null-conditional call skips it and the error is not reported.
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingSeatingPlans, ex, NameOf(LoadDataAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class

End Namespace
