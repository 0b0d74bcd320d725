' Loads roadmaps for a date interval from the repository on a background task, sorts them by
' SortId, and can add group rows built by a grouping service chosen from SelectedGroupTyp.
' GroupRoadmaps rebuilds this grouping after loading, creating, opening or removing a roadmap, and
' when the group type changes. It first strips the previous group rows and their parent links,
' then links top-level roadmaps to new group rows through ParentId. Selection changes raise
' property notifications and the SelectedRoadmapChanged event. Creating and opening need the
' optional command component; without it they stay unavailable.
Imports Models
Imports Models.Grouping
Imports Models.Common
Imports Models.Common.Collections
Imports Models.Common.Extensions
Imports Models.Roadmaps
Imports Models.Roadmaps.Extensions
Imports ViewModels.Grouping
Imports ViewModels.Services

Namespace Roadmaps.Lists

    Partial Public Class RoadmapListViewModel
        Inherits AutoSaveViewModelBase
        Implements INotifySelectedRoadmapChanged

        Private _repository As IRoadmapsDataComponentSystem

        Private _commands As CommandComponentSystem

        ''' <summary>
        ''' The defaults of this field and _intervalEnd cover the current calendar year. Changing
        ''' either bound does not reload; GetRoadmaps reads them only during LoadRoadmapsAsync.
        ''' </summary>
        Private _intervalStart As Date = New Date(Date.Now.Year, 1, 1)

        Public Property IntervalStart As Date
            Get
                Return _intervalStart
            End Get
            Set(value As Date)
                If Equals(_intervalStart, value) Then
                    Return
                End If

                _intervalStart = value
                OnPropertyChanged("IntervalStart")
            End Set
        End Property

        Private _intervalEnd As Date = New Date(Date.Now.Year, 12, 31)

        Public Property IntervalEnd As Date
            Get
                Return _intervalEnd
            End Get
            Set(value As Date)
                If Equals(_intervalEnd, value) Then
                    Return
                End If

                _intervalEnd = value
                OnPropertyChanged("IntervalEnd")
            End Set
        End Property

        Private _GroupTypes As EnumCollection(Of GroupType)

        Public ReadOnly Property GroupTypes As EnumCollection(Of GroupType)
            Get
                Return _GroupTypes
            End Get
        End Property

        Private _selectGroupTyp As GroupType
        Public Property SelectedGroupTyp As GroupType
            Get
                Return _selectGroupTyp
            End Get
            Set(value As GroupType)
                ' A new group type regroups the current list at once, which also moves the
                ' selection to the first sorted row.
                If _selectGroupTyp <> value Then
                    _selectGroupTyp = value
                    OnPropertyChanged("SelectedGroupTyp")
                    GroupRoadmaps()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Holds the group rows that GroupRoadmaps added last, so ClearRoadmapGroupings can remove
        ''' exactly those. It is Nothing before any grouping and after a clear.
        ''' </summary>
        Private _currentRoadmapGroupItems As List(Of Roadmap)
        Private _isGroupingEnabled As Boolean

        Public Property IsGroupingEnabled As Boolean
            Get
                Return _isGroupingEnabled
            End Get
            Set(value As Boolean)
                If _isGroupingEnabled <> value Then
                    _isGroupingEnabled = value
                    OnPropertyChanged("IsGroupingEnabled")
                End If
            End Set
        End Property

        Public Sub New(repository As IRoadmapsDataComponentSystem, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing)
            MyBase.New()

            _repository = Me.ArgumentNull(repository, Nothing, ".ctor")
            SetServices(services)
            _commands = commands
            ' Display names go through null-conditional calls, so a missing factory or names
            ' service yields a Nothing name instead of an exception.
            _GroupTypes = New EnumCollection(Of GroupType)(
                Function(s)
                    Return ServicesFactory?.GetEnumNamesService()?.GetName(s)
                End Function)
        End Sub

        Public Event RoadmapsChanged(sender As Object, e As EventArgs)

        Private Sub OnRoadmapsChanged()
            RaiseEvent RoadmapsChanged(Me, New EventArgs)
        End Sub

        Private _roadmaps As New ObservableCollection(Of Roadmap)

        Public Property Roadmaps As ObservableCollection(Of Roadmap)
            Get
                Return _roadmaps
            End Get
            Set(value As ObservableCollection(Of Roadmap))
                If Equals(_roadmaps, value) Then
                    Return
                End If

                _roadmaps = value
                OnPropertyChanged("Roadmaps")
                OnRoadmapsChanged()
                ' Replacing the collection selects its first roadmap, or Nothing when the new
                ' collection is empty or Nothing.
                SelectedRoadmap = _roadmaps?.FirstOrDefault()
            End Set
        End Property

        Public Event SelectedRoadmapChanged As SelectedRoadmapChangedEventHandler Implements INotifySelectedRoadmapChanged.SelectedRoadmapChanged

        Private Sub OnRoadmapChanged(roadmap As Roadmap)
            RaiseEvent SelectedRoadmapChanged(Me, roadmap)
        End Sub

        Private _selectedRoadmap As Roadmap

        Public Property SelectedRoadmap As Roadmap
            Get
                Return _selectedRoadmap
            End Get
            Set(value As Roadmap)
                If Equals(_selectedRoadmap, value) Then
                    Return
                End If

                _selectedRoadmap = value
                OnPropertyChanged("SelectedRoadmap")
                ' Both derived properties depend on the selection, so they are notified along with
                ' it.
                OnPropertyChanged("IsRoadmapSelected")
                OnPropertyChanged("CanOpenRoadmap")
                OnRoadmapChanged(value)
            End Set
        End Property

        Public ReadOnly Property IsRoadmapSelected As Boolean
            Get
                ' Group rows do not count as a selected roadmap, which keeps open and remove
                ' disabled while a group row is selected.
                Return _selectedRoadmap IsNot Nothing AndAlso Not _selectedRoadmap.IsGroup
            End Get
        End Property

        Private Function GetRoadmaps() As ObservableCollection(Of Roadmap)
            Dim roadmaps = _repository.Roadmaps.GetRoadmaps(_intervalStart, _intervalEnd)
            Return New ObservableCollection(Of Roadmap)(roadmaps.OrderBy(Function(s) s.SortId))
        End Function

        Private Function GetRoadmapGroupings(roadmaps As IEnumerable(Of Roadmap)) As IEnumerable(Of Roadmap)
            ' Only top-level roadmaps are grouped. ClearRoadmapGroupings has already reset earlier
            ' group links, so roadmaps grouped before are top-level again here.
            Dim Grouping = roadmaps.Where(Function(s) Not s.ParentId.HasValue)

            GroupServiceBase.ClearGroupings(Grouping)

            Dim rowGroups As New List(Of IGroupable)
            ' Each non-None case runs the same three steps with a different service. Any other
            ' value leaves rowGroups empty and IsGroupingEnabled unchanged.
            Select Case _selectGroupTyp
                Case GroupType.None
                    IsGroupingEnabled = False
                Case GroupType.Category
                    IsGroupingEnabled = True
                    Dim rowGroupService = ServicesFactory?.GetGroupingServiceFactory()?.GetCategoryGroupService(ServicesFactory?.GetLocalizationService()?.None)
                    rowGroupService?.SetGroupings(Grouping)
                    rowGroups = rowGroupService?.GetGroupings(Grouping)?.ToList()
                Case GroupType.Group
                    IsGroupingEnabled = True
                    Dim rowGroupService = ServicesFactory?.GetGroupingServiceFactory()?.GetGroupGroupService(ServicesFactory?.GetLocalizationService()?.None)
                    rowGroupService?.SetGroupings(Grouping)
                    rowGroups = rowGroupService?.GetGroupings(Grouping)?.ToList()
                Case GroupType.State
                    IsGroupingEnabled = True
                    Dim rowGroupService = ServicesFactory?.GetGroupingServiceFactory()?.GetStateGroupService(ServicesFactory?.GetLocalizationService()?.None)
                    rowGroupService?.SetGroupings(Grouping)
                    rowGroups = rowGroupService?.GetGroupings(Grouping)?.ToList()
            End Select

            ' A missing factory or service makes the null-conditional chain return Nothing. That
            ' case, or an empty result, adds no group rows and leaves ParentId unset.
            If rowGroups Is Nothing OrElse rowGroups.Count = 0 Then
                Return New List(Of Roadmap)
            Else
                ' Each roadmap points at its group row through the Groupable_Id the service
                ' assigned. ClearRoadmapGroupings later recognises these links because ParentId
                ' equals Groupable_Id.
                For Each vm In Grouping
                    vm.ParentId = vm.Groupable_Id
                Next

                ' This Select is lazy, and every enumeration creates new Roadmap instances. The
                ' caller materialises it once, so the rows it adds are the same objects it removes
                ' later. A group without an id gets Guid.Empty as Id.
                Return rowGroups.Select(
                    Function(groupItem)
                        Return New Roadmap() With {
                            .Groupable_Color = groupItem.Groupable_Color,
                            .Groupable_Icon = groupItem.Groupable_Icon,
                            .Groupable_Id = groupItem.Groupable_Id,
                            .Id = If(groupItem.Groupable_Id, Guid.Empty),
                            .Groupable_Name = groupItem.Groupable_Name,
                            .Name = groupItem.Groupable_Name,
                            .Groupable_ParentId = groupItem.Groupable_ParentId,
                            .Groupable_Sort = groupItem.Groupable_Sort,
                            .SortId = groupItem.Groupable_Sort,
                            .IsGroup = True
                        }
                    End Function)
            End If
        End Function

        Private Sub GroupRoadmaps()
            ' Old group rows must go first. Otherwise they would count as top-level roadmaps,
            ' since their ParentId is never set, and would be grouped again.
            ClearRoadmapGroupings()

            _currentRoadmapGroupItems = GetRoadmapGroupings(_roadmaps).ToList
            _roadmaps.AddRange(_currentRoadmapGroupItems)

            OnRoadmapsChanged()

            ' Sorts by Groupable_Sort, then by SortId. A group row with Groupable_Sort 1 is chosen
            ' before one with Groupable_Sort 2, whatever their SortIds.
            SelectedRoadmap = _roadmaps.OrderBy(Function(s) s.Groupable_Sort).ThenBy(Function(s) s.SortId).FirstOrDefault
        End Sub

        Private Sub ClearRoadmapGroupings()
            If _currentRoadmapGroupItems IsNot Nothing Then
                _roadmaps.RemoveAll(Function(s) _currentRoadmapGroupItems.Contains(s))
            End If

            _currentRoadmapGroupItems?.Clear()
            _currentRoadmapGroupItems = Nothing

            ' Roadmaps whose ParentId and Groupable_Id are both Nothing also match here. Setting
            ' them to Nothing leaves them unchanged.
            For Each groupedRoadmap In _roadmaps.Where(Function(s) Equals(s.ParentId, s.Groupable_Id))
                groupedRoadmap.ParentId = Nothing
            Next
        End Sub


        Public ReadOnly Property CanCreateRoadmap As Boolean
            Get
                ' Creation is possible only when the command component supplies a create command.
                Return _commands?.GetCreateRoadmapCommand() IsNot Nothing
            End Get
        End Property

        Public Sub CreateRoadmap()
            If CanCreateRoadmap Then
                ' A Nothing result, such as a cancelled creation, leaves the list and the
                ' selection untouched.
                Dim r = _commands.GetCreateRoadmapCommand()?.CreateRoadmap()
                If r IsNot Nothing Then
                    _roadmaps.Add(r)
                    GroupRoadmaps()
                    ' GroupRoadmaps moves the selection to the first row, so the new roadmap is
                    ' selected again after regrouping.
                    SelectedRoadmap = r
                End If
            End If
        End Sub

        Public ReadOnly Property CanOpenRoadmap As Boolean
            Get
                Return Me.IsRoadmapSelected AndAlso _commands?.GetOpenRoadmapCommand() IsNot Nothing
            End Get
        End Property

        Public Sub OpenRoadmap()
            If CanOpenRoadmap Then
                ' After a successful open, the stored roadmap is copied into the existing instance
                ' so the list keeps the same object. The list is then regrouped, because category,
                ' group or state may have changed.
                If _commands.GetOpenRoadmapCommand().OpenRoadmap(_selectedRoadmap.Id) Then
                    Dim r = _repository.Roadmaps.GetRoadmap(_selectedRoadmap.Id)
                    ' Captured before GroupRoadmaps, which replaces the selection, so the opened
                    ' roadmap can be selected again.
                    Dim opened = _selectedRoadmap
                    _selectedRoadmap.CopyFrom(r)
                    GroupRoadmaps()
                    SelectedRoadmap = opened
                End If
            End If
        End Sub

        Public Sub RemoveRoadmap()
            If IsRoadmapSelected Then
                ' Deletes in the repository, removes locally, then marks changes and triggers the
                ' base class save. Regrouping afterwards drops group rows that no longer match any
                ' roadmap.
                _repository.Roadmaps.Delete(_selectedRoadmap)
                _roadmaps.Remove(_selectedRoadmap)
                HasChanges = True
                OnSaveChanges()
                GroupRoadmaps()
                SelectedRoadmap = _roadmaps.FirstOrDefault
            End If
        End Sub

        ''' <summary>
        ''' ReportProgresses on UIThread, otherwise Dispatcher is not accessable
        ''' </summary>
        Public Async Function LoadRoadmapsAsync() As Task
            Try
                ' The busy counter is decremented in Finally, so a failed load does not leave it
                ' raised.
                BusyOperations += 1
                LNS_StartLoading(Function(s) s.ReportProgressLoadingRoadmaps)
                ' GetRoadmaps runs on a background task, while the assignment after Await runs on
                ' the calling context. Assigning raises RoadmapsChanged and selects the first
                ' roadmap. GroupRoadmaps then adds group rows and raises it again.
                Roadmaps = Await Task.Factory.StartNew(Function() GetRoadmaps())
                GroupRoadmaps()
            Catch ex As Exception
                ' Any exception during loading or grouping goes to HandleException with the
                ' loading-error message selector instead of propagating to the caller.
                HandleException(ex, Function(s) s.ErrorLoadingRoadmaps)
            Finally
                BusyOperations -= 1
                LNS_EndLoading()
            End Try
        End Function

    End Class
End Namespace
