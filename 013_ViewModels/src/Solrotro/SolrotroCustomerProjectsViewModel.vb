Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.CustomerManagement
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports ViewModels.Services
Imports ViewModels.Solrotro.Tasks

Namespace Solrotro
    ''' <summary>
    ''' The customer projects of the user on the teamdesk; the selected project filters the task
    ''' board and links its notes, documents, lists and bookings.
    ''' </summary>
    Public Class SolrotroCustomerProjectsViewModel
        Inherits AutoSaveViewModelBase
        Implements ITaskFilterViewModel

        Private ReadOnly _repository As ISolrotroUnitOfWork
        Private ReadOnly _userEmploymentUID As Guid

        ''' <summary>
        ''' The employment id decides whose projects LoadProjectsAsync fetches; only the repository
        ''' is checked for Nothing.
        ''' </summary>
        Public Sub New(repository As ISolrotroUnitOfWork, employmentUID As Guid, Optional services As IServicesFactory = Nothing)
            _repository = ArgumentNull(repository)
            _userEmploymentUID = employmentUID
            SetServices(services)
        End Sub

        ''' <summary>
        ''' The whole collection is replaced on each load rather than refilled, which is why a
        ''' PropertyChanged for Projects is raised after each swap.
        ''' </summary>
        Private _projects As New ObservableCollection(Of CustomerProject)
        Public ReadOnly Property Projects As ObservableCollection(Of CustomerProject)
            Get
                Return _projects
            End Get
        End Property

        Private _selectedProject As CustomerProject
        Public Property SelectedProject As CustomerProject
            Get
                Return _selectedProject
            End Get
            Set(value As CustomerProject)
                ' Setting the same project again raises no events, so the task board is not
                ' refiltered.
                If Object.Equals(_selectedProject, value) Then Return
                _selectedProject = value
                OnPropertyChanged(NameOf(SelectedProject))
                OnPropertyChanged(NameOf(IsProjectSelected))
                ' The events that carry a project id are raised only for a real project.
                ' FilterChanged and HeaderTextChanged are raised on clearing as well, with Nothing
                ' as the header text.
                If value IsNot Nothing Then
                    RaiseEvent FocusedContentChanged(Me, value.ProjectUID)
                    RaiseEvent LinkChanged(Me, value.ProjectUID)
                End If
                RaiseEvent FilterChanged(Me)
                RaiseEvent HeaderTextChanged(Me, value?.Name)
            End Set
        End Property

        Public ReadOnly Property IsProjectSelected As Boolean
            Get
                Return _selectedProject IsNot Nothing
            End Get
        End Property

        Public Function InitializeAsync() As Task
            Return LoadProjectsAsync()
        End Function

        ''' <summary>
        ''' Loads the user's projects by priority, sort id and name. The selected project stays
        ''' selected while it is listed, else the first is selected.
        ''' </summary>
        Public Async Function LoadProjectsAsync() As Task
            Try
                BusyOperations += 1
                ' The query and the sorting run off the calling thread; the collection is built
                ' from the finished list after the Await.
                Dim loaded = Await Task.Factory.StartNew(Function() _repository.CustomerProjects.GetProjectsForEmployment(_userEmploymentUID).OrderBy(Function(x) x.Priority).ThenBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList)
                ' The selected id is read before the collection is replaced; it is Guid.Empty when
                ' nothing is selected.
                Dim selectedId = If(_selectedProject?.ProjectUID, Guid.Empty)
                _projects = New ObservableCollection(Of CustomerProject)(loaded)
                OnPropertyChanged(NameOf(Projects))
                ' The old selection is found again by ProjectUID, not by object. If it is no
                ' longer listed, the first project is selected; an empty list sets Nothing, which
                ' raises the clearing events.
                SelectedProject = If(_projects.FirstOrDefault(Function(x) x.ProjectUID = selectedId), _projects.FirstOrDefault)
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                ' The count is decremented in Finally, so a failed load still leaves the busy
                ' count balanced.
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' The employments that are members of the selected project; none without a selection.
        ''' </summary>
        Public Function GetParticipantEmploymentIDs() As IEnumerable(Of Guid)
            If _selectedProject Is Nothing Then Return New Guid() {}
            ' Distinct lists an employment once even if it appears among the members more than
            ' once.
            Return _repository.CustomerProjectMember.GetProjectMember(_selectedProject.ProjectUID).Select(Function(x) x.EmploymentUID).Distinct.ToList
        End Function

#Region "ITaskFilterViewModel"
        Public Event FocusedContentChanged As ITaskFilterViewModel.FocusedContentChangedEventHandler Implements ITaskFilterViewModel.FocusedContentChanged
        Public Event FilterChanged As ITaskFilterViewModel.FilterChangedEventHandler Implements ITaskFilterViewModel.FilterChanged
        Public Event LinkChanged As ITaskFilterViewModel.LinkChangedEventHandler Implements ITaskFilterViewModel.LinkChanged
        Public Event HeaderTextChanged As ITaskFilterViewModel.HeaderTextChangedEventHandler Implements ITaskFilterViewModel.HeaderTextChanged

        Private ReadOnly _availableTabLinks As New Dictionary(Of TaskBoardTabs, Integer) From {
            {TaskBoardTabs.Notes, NotizenLinkTypen.Kundenprojekt},
            {TaskBoardTabs.Documents, AnhangLinkTypen.KundeProjekt},
            {TaskBoardTabs.TreeList, TreeListLinkTyp.Kundenprojekt},
            {TaskBoardTabs.ContentData, 0},
            {TaskBoardTabs.Bookings, BuchungLinkTypen.Project}
        }
        ''' <summary>
        ''' The same dictionary instance is returned each time, so a change made by a caller is seen
        ''' by every other reader.
        ''' </summary>
        Public ReadOnly Property AvailableTabLinks As Dictionary(Of TaskBoardTabs, Integer) Implements ITaskFilterViewModel.AvailableTabLinks
            Get
                Return _availableTabLinks
            End Get
        End Property

        Public ReadOnly Property SelectedContentId As Guid? Implements ITaskFilterViewModel.SelectedContentId
            Get
                Return _selectedProject?.ProjectUID
            End Get
        End Property

        ''' <summary>
        ''' Ids that are not in the loaded list are ignored and leave the selection as it was;
        ''' nothing is loaded.
        ''' </summary>
        Public Sub SetSelectedContent(id As Guid) Implements ITaskFilterViewModel.SetSelectedContent
            Dim project = _projects.FirstOrDefault(Function(x) x.ProjectUID = id)
            If project IsNot Nothing Then SelectedProject = project
        End Sub

        ''' <summary>
        ''' The tasks of the selected project, read at each call; Nothing without a selection.
        ''' </summary>
        Public Function GetActiveFilter() As Func(Of BoardTask, Boolean) Implements ITaskFilterViewModel.GetActiveFilter
            If Not IsProjectSelected Then Return Nothing
            ' The lambda reads _selectedProject each time it runs, not when it is created. A later
            ' selection therefore changes what it matches, and the null check covers a selection
            ' cleared after the filter was handed out. Tasks without a CustomerProjectId never
            ' match.
            Return Function(task) task.CustomerProjectId.HasValue AndAlso _selectedProject IsNot Nothing AndAlso task.CustomerProjectId.Value = _selectedProject.ProjectUID
        End Function

        Public Function GetItemIds() As IEnumerable(Of Guid) Implements ITaskFilterViewModel.GetItemIds
            ' ToList takes a snapshot of the ids in list order, so a later reload does not change
            ' what the caller holds.
            Return _projects.Select(Function(x) x.ProjectUID).ToList
        End Function
#End Region
    End Class
End Namespace
