' Edits the participants attached to one object, identified by a participant object type and a
' Guid. LoadParticipantsAsync records that object and fetches its participants on a background
' task. Replacing the list selects its first entry, and Role, Function and SortId read and write
' through that selected participant. Adding, removing and editing mark the repository, set
' HasChanges and call OnSaveChanges from the auto-save base. Adding needs a loaded object plus the
' matching selection command, and removing needs a selection.
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports ViewModels.Employees.Command
Imports ViewModels.Organization.Commands
Imports ViewModels.Services

Namespace Participants

	Partial Public Class EditParticipantsViewModel
		Inherits AutoSaveViewModelBase

#Region "Constructor"

		''' <summary>
		''' Chains to the private constructor first, so Roles is built before the other fields. When
		''' a selection command is not given, the matching CanAdd property stays False.
		''' </summary>
		Sub New(ByVal repository As Models.Participants.IParticipantsRepository, Optional ByVal selectTeamCommand As ISelectTeamCommand = Nothing, Optional ByVal selectEmploymentCommand As ISelectEmploymentCommand = Nothing, Optional ByVal services As IServicesFactory = Nothing)
			MyClass.New(services?.GetEnumNamesService)
			_repository = ArgumentNull(repository)
			SetServices(services)
			_selectEmploymentCommand = selectEmploymentCommand
			_selectTeamCommand = selectTeamCommand
		End Sub

		''' <summary>
		''' Services come second here but third in the constructor it forwards to, so the arguments
		''' are reordered.
		''' </summary>
		Sub New(ByVal dataComponent As Models.Participants.IParticipantsDataComponent, Optional ByVal services As IServicesFactory = Nothing, Optional ByVal selectTeamCommand As ISelectTeamCommand = Nothing, Optional ByVal selectEmploymentCommand As ISelectEmploymentCommand = Nothing)
			Me.New(dataComponent.Participants, selectTeamCommand, selectEmploymentCommand, services)
		End Sub

		Sub New(ByVal dataComponent As Models.Participants.IParticipantsDataComponent, Optional ByVal services As IServicesFactory = Nothing, Optional ByVal commandComponentSystem As CommandComponentSystem = Nothing)
			' Without a command component system, both commands are Nothing and neither kind of
			' participant can be added.
			Me.New(dataComponent.Participants, commandComponentSystem?.GetSelectTeamCommand, commandComponentSystem?.GetSelectEmploymentCommand, services)
		End Sub

		Private Sub New(ByVal nameService As IEnumNamesService)
			' Roles is built once here and does not change afterwards; without a name service the names
			' are Nothing, as services are optional.
			_Roles = Models.Common.NameValuePair(Of ParticipantRole).CreateList(Function(s) nameService?.GetName(s))
		End Sub

#End Region

#Region "Properties"

		Private _repository As Models.Participants.IParticipantsRepository

#Region "Roles"

		Private _Roles As IEnumerable(Of Models.Common.NameValuePair(Of ParticipantRole))
		Public ReadOnly Property Roles As IEnumerable(Of Models.Common.NameValuePair(Of ParticipantRole))
			Get
				Return _Roles
			End Get
		End Property

#End Region

#Region "Participants"

		''' <summary>
		''' Starts as an empty collection, so bindings see an empty list before the first load.
		''' </summary>
		Private _participants As New Models.Common.Collections.ObservableCollection(Of Models.Participants.Participant)
		Public Property Participants As Models.Common.Collections.ObservableCollection(Of Models.Participants.Participant)
			Get
				Return _participants
			End Get
			Set(value As Models.Common.Collections.ObservableCollection(Of Models.Participants.Participant))
				' After a replacement, the selection moves to the first item, or to Nothing when
				' the new list is empty or Nothing.
				If Not Equals(_participants, value) Then
					_participants = value
					OnPropertyChanged()
					SelectedParticipant = _participants?.FirstOrDefault
				End If
			End Set
		End Property

		''' <summary>
		''' Raised after every dependent property notification in the SelectedParticipant setter.
		''' </summary>
		Public Event SelectedParticipantChanged(ByVal sender As Object, ByVal participant As Models.Participants.Participant)

		Private Sub OnSelectedParticipantChanged(ByVal participant As Models.Participants.Participant)
			RaiseEvent SelectedParticipantChanged(Me, participant)
		End Sub

		Private _selectedParticipant As Models.Participants.Participant
		Public Property SelectedParticipant As Models.Participants.Participant
			Get
				Return _selectedParticipant
			End Get
			Set(value As Models.Participants.Participant)
				' Role, Function, SortId and the Can flags all read through _selectedParticipant,
				' so each must be notified on every change of selection.
				If Not Equals(_selectedParticipant, value) Then
					_selectedParticipant = value
					OnPropertyChanged()
					OnPropertyChanged(NameOf(IsParticipantSelected))
					OnPropertyChanged(NameOf(Role))
					OnPropertyChanged(NameOf([Function]))
					OnPropertyChanged(NameOf(SortId))
					OnPropertyChanged(NameOf(CanRemoveParticipant))
					OnSelectedParticipantChanged(value)
				End If
			End Set
		End Property

		Public ReadOnly Property IsParticipantSelected As Boolean
			Get
				Return _selectedParticipant IsNot Nothing
			End Get
		End Property

		Public Property Role As ParticipantRole
			Get
				' With no selection this returns 0 converted to ParticipantRole, not Nothing.
				Return If(_selectedParticipant?.Role, 0)
			End Get
			Set(value As ParticipantRole)
				' Writes with no selection or with an unchanged value are ignored, so they never
				' trigger a save.
				If [IsParticipantSelected] AndAlso Not _selectedParticipant.Role = value Then
					_selectedParticipant.Role = value
					OnParticipantChanged()
				End If
			End Set
		End Property

		Public Property [Function] As String
			Get
				Return _selectedParticipant?.Function
			End Get
			Set(value As String)
				If [IsParticipantSelected] AndAlso Not Equals(_selectedParticipant.Function, value) Then
					_selectedParticipant.Function = value
					OnParticipantChanged()
				End If
			End Set
		End Property

		Public Property SortId As Integer
			Get
				Return If(_selectedParticipant?.SortId, 0)
			End Get
			Set(value As Integer)
				If [IsParticipantSelected] AndAlso Not _selectedParticipant.SortId = value Then
					_selectedParticipant.SortId = value
					OnParticipantChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' CallerMemberName supplies the calling setter's name. For example, changing SortId from 3
		''' to 5 marks the participant changed, sets HasChanges, calls OnSaveChanges and only then
		''' raises PropertyChanged for SortId.
		''' </summary>
		Private Sub OnParticipantChanged(<CallerMemberName> Optional ByVal propertyname As String = Nothing)
			If IsParticipantSelected Then
				_repository.MarkAsChanged(_selectedParticipant)
				HasChanges = True
				OnSaveChanges()
				OnPropertyChanged(propertyname)
			End If
		End Sub

#End Region

#End Region

#Region "Methods"

#Region "LoadParticipantsAsync"

		Private _objectTyp? As ParticipantObjectTyp
		Private _objectId? As Guid

		Public ReadOnly Property ObjectSet As Boolean
			Get
				' Both values are set together in LoadParticipantsAsync, so this is False until
				' the first load.
				Return _objectTyp.HasValue AndAlso _objectId.HasValue
			End Get
		End Property

		Private Function GetParticipants(ByVal objectTyp As ParticipantObjectTyp, ByVal objectId As Guid) As Models.Common.Collections.ObservableCollection(Of Models.Participants.Participant)
			Return New Models.Common.Collections.ObservableCollection(Of Models.Participants.Participant)(_repository.GetParticipants(objectTyp, objectId))
		End Function

		Public Async Function LoadParticipantsAsync(ByVal objectTyp As ParticipantObjectTyp, ByVal objectId As Guid) As System.Threading.Tasks.Task
			Try
				' The Finally block undoes this increment, so the busy counter balances even when
				' loading fails.
				BusyOperations += 1
				_objectTyp = objectTyp
				_objectId = objectId
				' Raised before the await, so the add commands become available while the list is
				' still loading.
				OnPropertyChanged(NameOf(ObjectSet))
				OnPropertyChanged(NameOf(CanAddEmploymentParticipant))
				OnPropertyChanged(NameOf(CanAddTeamParticipant))
				' The repository read runs on a task from Task.Factory.StartNew. The Participants
				' setter, and with it the reset of the selection, runs after the await.
				Participants = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetParticipants(objectTyp, objectId))
			Catch ex As Exception
				' The exception is not rethrown; HandleException gets it together with a selector
				' for the loading error message.
				HandleException(ex, Function(s) s.ErrorLoadingParticipants)
			Finally
				BusyOperations -= 1
			End Try
		End Function

#End Region

#Region "AddEmploymentParticipant"

		Private _selectEmploymentCommand As ISelectEmploymentCommand
		Public ReadOnly Property CanAddEmploymentParticipant As Boolean
			Get
				Return _selectEmploymentCommand IsNot Nothing AndAlso ObjectSet
			End Get
		End Property

		Public Sub AddEmploymentParticipant()
			If CanAddEmploymentParticipant Then
				Dim participant As Models.Participants.Participant
				' The TypeIds of the current participants are passed to the selection command.
				' When it returns Nothing, nothing is added.
				Dim employment = _selectEmploymentCommand.GetEmployment(_participants.Select(Function(s) s.TypeId), True, Nothing, Nothing)
				If employment IsNot Nothing Then
					' CanAddEmploymentParticipant holds only once LoadParticipantsAsync has set
					' _objectTyp and _objectId. New participants start with role Spectator.
					participant = New Models.Participants.Participant With {.Id = System.Guid.NewGuid, .ObjectId = _objectId.Value, .ObjectTyp = _objectTyp.Value, .Role = ParticipantRole.Spectator, .Type = ParticipantType.Employment, .TypeColor = employment.EmployeeColor, .TypeId = employment.EmploymentUID, .TypeName = employment.EmployeeName}
					' The participant goes into both the repository and the bound collection. It
					' is selected last, so the editor shows it at once.
					_repository.Add(participant)
					_participants.Add(participant)
					HasChanges = True
					OnSaveChanges()
					SelectedParticipant = participant
				End If
			End If
		End Sub

#End Region

#Region "AddTeamParticipant"

		Private _selectTeamCommand As ISelectTeamCommand
		Public ReadOnly Property CanAddTeamParticipant As Boolean
			Get
				Return _selectTeamCommand IsNot Nothing AndAlso ObjectSet
			End Get
		End Property

		Public Sub AddTeamParticipant()
			If CanAddTeamParticipant Then
				Dim participant As Models.Participants.Participant
				_participants.Select(Function(s) s.TypeId)
				' This follows the same sequence as AddEmploymentParticipant, but the team dialog
				' is given no existing TypeIds.
				Dim team = _selectTeamCommand.GetTeam
				If team IsNot Nothing Then
					' The type, colour, id and name come from the chosen team, and the role starts
					' as Spectator.
					participant = New Models.Participants.Participant With {.Id = System.Guid.NewGuid, .ObjectId = _objectId.Value, .ObjectTyp = _objectTyp.Value, .Role = ParticipantRole.Spectator, .Type = ParticipantType.Team, .TypeColor = team.Color, .TypeId = team.TeamUID, .TypeName = team.Name}
					_repository.Add(participant)
					_participants.Add(participant)
					HasChanges = True
					OnSaveChanges()
					SelectedParticipant = participant
				End If
			End If
		End Sub

		Public ReadOnly Property CanRemoveParticipant As Boolean
			Get
				' This is notified through the SelectedParticipant setter, because it depends only
				' on the selection.
				Return IsParticipantSelected
			End Get
		End Property

		Sub RemoveParticipant()
			If CanRemoveParticipant Then
				' The participant is deleted from the repository before it leaves the list, while
				' _selectedParticipant still refers to it.
				_repository.Delete(_selectedParticipant)
				_participants.Remove(_selectedParticipant)
				HasChanges = True
				OnSaveChanges()
				' The selection falls back to the first remaining participant. Once the list is
				' empty it becomes Nothing, which makes CanRemoveParticipant False.
				SelectedParticipant = _participants.FirstOrDefault
			End If
		End Sub

#End Region

#End Region

	End Class

End Namespace
