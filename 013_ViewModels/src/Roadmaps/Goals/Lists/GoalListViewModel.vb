' Keeps a bindable list of goals fetched from the data components and tracks which goal is
' selected. Loads run the fetch through Task.Factory.StartNew and assign the result to Goals,
' whose setter raises PropertyChanged and GoalsChanged and then selects the first goal. Edits
' inside the current collection also raise GoalsChanged.
Imports System.Threading.Tasks
Imports ViewModels.Services
Imports Models.Roadmaps.Goals
Imports Models.Common.Collections
Namespace Roadmaps.Goals.Lists
	Public Class GoalListViewModel
		Inherits ViewModelBase

		Public Sub New(dataComponents As IGoalsDataComponentSystem, Optional services As IServicesFactory = Nothing)
			MyBase.New()

			_dataComponents = ArgumentNull(dataComponents, Nothing, ".ctor")
			SetServices(services)
			' VB runs field initializers right after MyBase.New, so _goals already holds the empty
			' collection here and its edits raise GoalsChanged from the start.
			If _goals IsNot Nothing Then AddHandler _goals.CollectionChanged, AddressOf OnGoalsChanged
		End Sub
#Region "Fields"

	Private _dataComponents As IGoalsDataComponentSystem
#End Region

#Region "GoalsChanged"
Public Event GoalsChanged(sender As Object, e As EventArgs)

#Region "GoalsChanged Event Raiser"
''' <summary>
''' The optional parameters let this serve both as a CollectionChanged handler and as a plain call
''' from the Goals setter; the incoming sender is ignored and Me is always reported.
''' </summary>
Private Sub OnGoalsChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
    RaiseEvent GoalsChanged(Me, New EventArgs())
End Sub
#End Region
#End Region

#Region "Goals"
		Private _goals As New ObservableCollection(Of Goal)
		Public Property Goals As ObservableCollection(Of Goal)
			Get
				Return _goals
			End Get
			Set
        If Not Object.Equals(_goals, [Value]) Then
            _goals = [Value]
            OnPropertyChanged(NameOf(Goals))
				If _goals IsNot Nothing Then AddHandler _goals.CollectionChanged, AddressOf OnGoalsChanged
            OnGoalsChanged()

            ' Selection moves to the first goal of the new list, or to Nothing when that list is
            ' empty or Nothing.
            SelectedGoal = [Value]?.FirstOrDefault()
        End If
    End Set
  End Property
#End Region

#Region "Public Sub Clear"
    Public Sub Clear()
			' Clearing does not reset SelectedGoal.
			Goals?.Clear()
    End Sub
#End Region

#Region "SelectedGoalChanged"
    Public Event SelectedGoalChanged(sender As Object, goal As Goal)

#Region "SelectedGoalChanged Event Raiser"
    Private Sub OnSelectedGoalChanged(goal As Goal)
        RaiseEvent SelectedGoalChanged(Me, goal)
    End Sub
#End Region
#End Region

#Region "SelectedGoal"
    Private _selectedGoal As Goal
    Public Property SelectedGoal As Goal
        Get
            Return _selectedGoal
        End Get
        Set(value As Goal)
            If Not Object.Equals(_selectedGoal, value) Then
                _selectedGoal = value
                OnPropertyChanged(NameOf(SelectedGoal))
                OnPropertyChanged(NameOf(IsGoalSelected))
					OnSelectedGoalChanged(value)
            End If
        End Set
    End Property
#End Region

#Region "IsGoalSelected"
    Public ReadOnly Property IsGoalSelected As Boolean
        Get
            Return _selectedGoal IsNot Nothing
        End Get
    End Property
#End Region

#Region "GetGoals"
		Private Function GetGoals() As ObservableCollection(Of Goal)
        Return New ObservableCollection(Of Goal)(_dataComponents.Goals.GetGoals())
    End Function
#End Region

#Region "LoadGoalsAsync"
    Public Async Function LoadGoalsAsync() As Task

			' The count is lowered in Finally, so it stays balanced even when loading throws.
			BusyOperations += 1
        Try
            ' An exception thrown by GetGoals on the worker task resurfaces at this Await, and
            ' Goals then stays unchanged.
            Goals = Await Task.Factory.StartNew(AddressOf GetGoals)

        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingGoals)
			Finally
				BusyOperations -= 1

        End Try
    End Function

	Public Async Function LoadGoalsAsync(loadingFunc As Func(Of IGoalsDataComponent, IList(Of Goal))) As Task

		BusyOperations += 1
		Try
			' loadingFunc receives the data components and decides what to fetch; its list is
			' wrapped and assigned through the same Goals setter as the other overload.
			Goals = Await Task.Factory.StartNew(Function() New ObservableCollection(Of Goal)(loadingFunc(_dataComponents)))

		Catch ex As Exception
			HandleException(ex, Function(s) s.ErrorLoadingGoals)
		Finally
			BusyOperations -= 1

		End Try
	End Function
#End Region
End Class
End Namespace
