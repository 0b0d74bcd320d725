' Lists the seating plans of the selected room reservation, tracks which one is selected and
' exposes that plan's fields for editing. Each edit is written straight into the selected plan,
' marked as changed in the unit of work, and followed by an autosave request through
' OnSaveChanges. Plans are loaded on a worker thread, and a version counter throws away loads that
' a newer load has overtaken. Diagram edits are queued and, on SaveLocalChangesToRepositoryAsync,
' copied into the linked seating plan if it is a Backup. Otherwise they go into a new Backup
' seating plan, and the reservation plan is repointed to it.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums.Rooms
Imports Models.Rooms
Imports ViewModels.Services

Namespace Rooms
  Public Class ReservationSeatingPlansViewModel
    Inherits AutoSaveViewModelBase

    Private ReadOnly _repository As IRoomsUnitOfWork
    Private ReadOnly _services As IServicesFactory
    Private ReadOnly _commands As IRoomsModuleCommandFactory
    Private _plans As New ObservableCollection(Of ReservationSeatingPlan)
    Public Delegate Sub SelectedPlanChangedEventHandler(plan As ReservationSeatingPlan)
    Public Event SelectedPlanChanged As SelectedPlanChangedEventHandler
    Private _selectedPlan As ReservationSeatingPlan
    ''' <summary>
    ''' The constructor does not check this delegate for Nothing, and every use goes through
    ''' ?.Invoke, so a missing delegate behaves like having no selected reservation.
    ''' </summary>
    Private ReadOnly _getSelectedReservation As Func(Of RoomReservation)
    ''' <summary>
    ''' Holds the plans whose diagram was edited through PlanDiagramData since the last successful
    ''' save; being a set, repeated edits queue a plan only once.
    ''' </summary>
    Private ReadOnly _withChangedDiagrams As New HashSet(Of ReservationSeatingPlan)
    ''' <summary>
    ''' Each LoadPlansAsync call increments this, and a load only publishes its result if no later
    ''' load started meanwhile.
    ''' </summary>
    Private _loadVersion As Integer

    Public Sub New(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory, getSelectedReservation As Func(Of RoomReservation))

      If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
      If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
      If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))

      _repository = repository
      _services = services
      _commands = commands
      _getSelectedReservation = getSelectedReservation

    End Sub

    Public Property Plans As ObservableCollection(Of ReservationSeatingPlan)
      Get
        Return _plans
      End Get
      Set(value As ObservableCollection(Of ReservationSeatingPlan))
        ' The selection is kept if the new list still contains it; otherwise the first plan is
        ' selected, or Nothing when the list is Nothing or empty.
        If Not Equals(_plans, value) Then
          Dim previousSelection = _selectedPlan
          ' Nothing is replaced by an empty collection, so the getter never returns Nothing.
          _plans = If(value, New ObservableCollection(Of ReservationSeatingPlan))
          OnPropertyChanged()
          If previousSelection Is Nothing OrElse Not _plans.Contains(previousSelection) Then
            Me.SelectedPlan = If(value Is Nothing, Nothing, value.FirstOrDefault)
          End If
        End If
      End Set
    End Property

    Public Property SelectedPlan As ReservationSeatingPlan
      Get
        Return _selectedPlan
      End Get
      Set(value As ReservationSeatingPlan)
        If Not Equals(_selectedPlan, value) Then
          _selectedPlan = value
          OnPropertyChanged()

          ' All Plan* properties read through _selectedPlan, so a new selection must notify each
          ' of them for bindings to re-read.
          OnPropertyChanged(NameOf(PlanDiagramData))
          OnPropertyChanged(NameOf(PlanNote))
          OnPropertyChanged(NameOf(PlanSeatingTemplateName))
          OnPropertyChanged(NameOf(PlanTitle))
          OnPropertyChanged(NameOf(PlanValidFrom))
          OnPropertyChanged(NameOf(PlanValidUntil))
          OnPropertyChanged(NameOf(IsPlanSelected))
          OnPropertyChanged(NameOf(CanRemoveSeatingPlan))
          OnPropertyChanged(NameOf(CanSetSeatingPlan))

          ' Raised after the property notifications, with the new plan, which may be Nothing.
          RaiseEvent SelectedPlanChanged(value)
        End If
      End Set
    End Property

    Public Property PlanDiagramData As Byte()
      Get
        Return _selectedPlan?.SeatingPlanDiagramData
      End Get
      Set(value As Byte())
        If _selectedPlan Is Nothing Then
          Return
        End If
        ' Equals on arrays compares references, so assigning any new array counts as a change even
        ' if its bytes match.
        If Not Equals(_selectedPlan.SeatingPlanDiagramData, value) Then
          _selectedPlan.SeatingPlanDiagramData = value
          ' Queues the plan so the next save pushes this diagram into the seating plan store.
          _withChangedDiagrams.Add(_selectedPlan)
          OnPlanChanged()
        End If
      End Set
    End Property

    Public Property PlanNote As String
      Get
        Return _selectedPlan?.Note
      End Get
      Set(value As String)
        If _selectedPlan Is Nothing Then
          Return
        End If
        If Not String.Equals(_selectedPlan.Note, value) Then
          _selectedPlan.Note = value
          OnPlanChanged()
        End If
      End Set
    End Property

    Public ReadOnly Property PlanSeatingTemplateName As String
      Get
        Return _selectedPlan?.SeatingPlanName
      End Get
    End Property


    Public Property PlanTitle As String
      Get
        Return _selectedPlan?.Name
      End Get
      Set(value As String)
        ' The title is passed through GetCuttedString with a limit of 255 before the comparison,
        ' so the comparison uses the processed value.
        value = GetCuttedString(value, 255)
        If _selectedPlan Is Nothing Then
          Return
        End If
        If Not String.Equals(_selectedPlan.Name, value) Then
          _selectedPlan.Name = value
          OnPlanChanged()
        End If
      End Set
    End Property

    Public Property PlanValidFrom As Date?
      Get
        Return _selectedPlan?.ValidFrom
      End Get
      Set(value As Date?)
        If _selectedPlan Is Nothing Then
          Return
        End If
        If IsDifferent(_selectedPlan.ValidFrom, value) Then
          _selectedPlan.ValidFrom = value
          OnPlanChanged()
        End If
      End Set
    End Property

    Public Property PlanValidUntil As Date?
      Get
        Return _selectedPlan?.ValidUntil
      End Get
      Set(value As Date?)
        If _selectedPlan Is Nothing Then
          Return
        End If
        If IsDifferent(_selectedPlan.ValidUntil, value) Then
          _selectedPlan.ValidUntil = value
          OnPlanChanged()
        End If
      End Set
    End Property


    Public ReadOnly Property IsPlanSelected As Boolean
      Get
        Return _selectedPlan IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' CallerMemberName fills propertyName with the calling property's name, so the final
    ''' notification names the edited property. The order is fixed: mark the entity changed, set
    ''' HasChanges, request the save, then notify.
    ''' </summary>
    Private Sub OnPlanChanged(<CallerMemberName> Optional propertyName As String = Nothing)
      _repository.ReservationSeatingPlans.MarkAsChanged(_selectedPlan)
      HasChanges = True
      OnSaveChanges()
      OnPropertyChanged(propertyName)
    End Sub

    Public ReadOnly Property CanAddSeatingPlan As Boolean
      Get
        ' This is re-notified only at the end of LoadPlansAsync, so bindings see it refresh after
        ' each reservation load.
        Return _getSelectedReservation?.Invoke IsNot Nothing AndAlso _commands.GetSelectSeatingPlanCommand IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property CanRemoveSeatingPlan As Boolean
      Get
        Return _selectedPlan IsNot Nothing
      End Get
    End Property

    Public ReadOnly Property CanSetSeatingPlan As Boolean
      Get
        If _selectedPlan Is Nothing OrElse _commands.GetSelectSeatingPlanCommand Is Nothing Then
          Return False
        End If
        Return _getSelectedReservation?.Invoke IsNot Nothing
      End Get
    End Property

    Public Sub AddSeatingPlan()
      Dim reservation = _getSelectedReservation?.Invoke
      If reservation Is Nothing Then
        Return
      End If

      ' If the command factory returns Nothing, the ?. makes chosenPlan Nothing, and the method
      ' ends without changes.
      Dim chosenPlan As SeatingPlan = _commands.GetSelectSeatingPlanCommand()?.SelectSeatingPlan(reservation.RoomId)

      If chosenPlan Is Nothing Then
        Return
      End If

      ' The new plan takes the template's name as its title and its diagram as a starting copy,
      ' and is linked by ReservationId. It is not queued in _withChangedDiagrams.
      Dim newPlan As New ReservationSeatingPlan() With {
          .Id = Guid.NewGuid,
          .Name = chosenPlan.Name,
          .ReservationId = reservation.Id,
          .SeatingPlanDiagramData = chosenPlan.DiagramData,
          .SeatingPlanId = chosenPlan.Id,
          .SeatingPlanName = chosenPlan.Name,
          .SeatingPlanType = SeatingPlanTypes.Standard
        }

      ' The plan is registered in the repository and saved before it joins the list, and is then
      ' selected so the editor shows it.
      _repository.ReservationSeatingPlans.Add(newPlan)

      HasChanges = True
      OnSaveChanges()

      _plans.Add(newPlan)
      Me.SelectedPlan = newPlan
    End Sub

    Public Sub RemoveSeatingPlan()
      If CanRemoveSeatingPlan = False Then
        Return
      End If
      Dim removedPlan = _selectedPlan
      ' The plan is dropped from the queue so a deleted plan's diagram is not pushed into seating
      ' plans at the next save.
      _withChangedDiagrams.Remove(removedPlan)
      _repository.ReservationSeatingPlans.Delete(removedPlan)
      HasChanges = True
      OnSaveChanges()

      _plans.Remove(removedPlan)
      ' If the removed plan is still selected, the selection falls to the first remaining plan, or
      ' Nothing when the list is now empty.
      If Equals(removedPlan, _selectedPlan) Then
        SelectedPlan = _plans.FirstOrDefault()
      End If
    End Sub

    Public Sub SetSeatingPlan()
      If _selectedPlan Is Nothing Then
        Return
      End If

      Dim reservation = _getSelectedReservation?.Invoke
      If reservation Is Nothing Then
        Return
      End If

      Dim chosenPlan As SeatingPlan = _commands.GetSelectSeatingPlanCommand()?.SelectSeatingPlan(reservation.RoomId)
      If chosenPlan Is Nothing Then
        Return
      End If

      ' The template and its diagram are swapped in place without queuing the plan in
      ' _withChangedDiagrams.
      _selectedPlan.SeatingPlanId = chosenPlan.Id
      _selectedPlan.SeatingPlanDiagramData = chosenPlan.DiagramData
      _selectedPlan.SeatingPlanName = chosenPlan.Name

      ' OnPlanChanged notifies PlanSeatingTemplateName; PlanDiagramData is notified separately
      ' because the diagram changed too.
      OnPlanChanged(NameOf(PlanSeatingTemplateName))
      OnPropertyChanged(NameOf(PlanDiagramData))
    End Sub

    Private Function GetPlans(reservationId As Guid) As ObservableCollection(Of ReservationSeatingPlan)
      ' This runs on a worker thread from LoadPlansAsync. Plans are ordered by ValidFrom, then
      ' ValidUntil, and a Nothing date sorts before any set date.
      Dim reservationPlans As IList(Of ReservationSeatingPlan) = _repository.ReservationSeatingPlans.GetReservationPlans(reservationId)

      Dim plansOrdered = From plan In reservationPlans Order By plan.ValidFrom, plan.ValidUntil

      Return New ObservableCollection(Of ReservationSeatingPlan)(plansOrdered)
    End Function

    ''' <summary>
    ''' The method is Shared, so it works only on its arguments while running on a worker thread. It
    ''' fetches every referenced seating plan in one call and matches them by Id. Changed plans
    ''' whose seating plan is not found are skipped.
    ''' </summary>
    Private Shared Sub UpdatePlans(repository As IRoomsUnitOfWork, withChangedDiagrams As IEnumerable(Of ReservationSeatingPlan), creatorId As Guid)
      Dim seatingPlanIds = From p In withChangedDiagrams Select p.SeatingPlanId
      Dim savedPlans = repository.SeatingPlans.GetPlans(seatingPlanIds)
      Dim plansById = savedPlans.ToDictionary(Function(x) x.Id, Function(x) x)
      Dim savedPlan As SeatingPlan = Nothing

      For Each changedPlan In withChangedDiagrams
        If plansById.TryGetValue(changedPlan.SeatingPlanId, savedPlan) Then
          UpdatePlan(repository, changedPlan, savedPlan, creatorId)
        End If
      Next
    End Sub

    Private Shared Sub UpdatePlan(repository As IRoomsUnitOfWork, changed As ReservationSeatingPlan, savedPlan As SeatingPlan, creatorId As Guid)
      ' A Backup seating plan is overwritten in place; in any other case the fetched seating plan
      ' is left unchanged and a new Backup copy is made.
      If savedPlan.Type = SeatingPlanTypes.Backup Then
        savedPlan.DiagramData = changed.SeatingPlanDiagramData
        repository.SeatingPlans.MarkAsChanged(savedPlan)
        Return
      End If

      ' The name joins the template name and the plan title; for example, template "Hall A" and
      ' title "Gala" give "Hall A-Gala".
      Dim newPlan = New SeatingPlan With {
                           .Color = savedPlan.Color,
                           .CreatedAt = DateTime.Now,
                           .CreatorUID = creatorId,
                           .DiagramData = changed.SeatingPlanDiagramData,
                           .Id = Guid.NewGuid,
                           .Name = $"{savedPlan.Name}-{changed.Name}",
                           .RoomId = savedPlan.RoomId,
                           .Shortname = savedPlan.Shortname,
                           .SortId = savedPlan.SortId,
                           .Type = SeatingPlanTypes.Backup}

      ' Repointing means the next save of this plan finds the Backup and takes the in-place branch
      ' instead of making another copy.
      changed.SeatingPlanId = newPlan.Id
      changed.SeatingPlanName = newPlan.Name
      repository.SeatingPlans.Add(newPlan)
    End Sub

    Public Async Function LoadPlansAsync(reservationId As Guid) As Task
      Try
        ' BusyOperations is a counter, decremented in Finally, so overlapping loads and saves each
        ' keep the busy state until all finish.
        BusyOperations += 1

        _loadVersion += 1
        Dim loadVersion = _loadVersion
        ' Example: a load for reservation A starts as version 1, then B as version 2. If A
        ' finishes last, 1 does not equal 2, so A's plans are discarded.
        Dim loadedPlans = Await Task.Run(Function() GetPlans(reservationId))
        If loadVersion = _loadVersion Then
          Plans = loadedPlans
        End If

      Catch ex As Exception
        ' Both service lookups use ?., so a missing handler or localization service means the
        ' error is not reported.
        _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingSeatingPlans, ex, NameOf(LoadPlansAsync))
      Finally
        OnPropertyChanged(NameOf(CanAddSeatingPlan))
        BusyOperations -= 1
      End Try
    End Function

    Public Async Sub HandleSelectedReservationChanged(reservation As RoomReservation)
      ' A Nothing reservation still triggers a load, using Guid.Empty as the id.
      Await LoadPlansAsync(If(reservation Is Nothing, Guid.Empty, reservation.Id))
    End Sub

    Public Async Function SaveLocalChangesToRepositoryAsync() As Task(Of Boolean)
      ' With no queued diagram edits, there is nothing to push, and the save counts as successful.
      If _withChangedDiagrams.Count = 0 Then
        Return True
      End If

      Try
        BusyOperations += 1
        ' Without an environment provider or user id, new Backup plans get Guid.Empty as their
        ' creator.
        Dim creatorId = If(_services.GetEnvironmentProvider?.GetUserEmploymentId, Guid.Empty)
        ' UpdatePlans enumerates a snapshot of this set on a worker thread. The snapshot's plans are
        ' removed only after that succeeds, so on failure the changed plans stay queued for the next save.
        Dim plansToUpdate = _withChangedDiagrams.ToList()
        Await Task.Run(Sub() UpdatePlans(_repository, plansToUpdate, creatorId))
        _withChangedDiagrams.ExceptWith(plansToUpdate)
        Return True
      Catch ex As Exception
        ' Returning False tells the caller the save failed, while the queued plans remain in
        ' _withChangedDiagrams.
        _services.GetExceptionHandler?.HandleException(_services.GetLocalizationService?.ErrorSavingData, ex, NameOf(SaveLocalChangesToRepositoryAsync))
        Return False
      Finally
        BusyOperations -= 1
      End Try
    End Function

  End Class

End Namespace
