' Supplies the list of smart views a user can choose for task lists and tracks which one is
' selected. LoadSmartViewsAsync runs BuildAllSmartViews on a background task, which fetches stored
' views within the filter scope, deserializes the JSON ones and keeps those matching the user's
' employment or team IDs. The results fill _allSmartViews and _viewKeys, and SetDisplaySmartViews
' then narrows them by list mode into SmartViews. Assigning SmartViews reselects the previous view
' by ViewUID, and every selection change raises SmartViewChanged. Edit, create and remove reload
' using the last mode, and SetFilter, called by the constructor, sets the scope that loading uses.
Imports ViewModels.TaskManagement
Imports ViewModels.Services
Imports ViewModels.Common
Imports Models.TaskManagement
Imports Models.Common
Imports ViewModels.Pins
Imports HumanResourcesEnums

Namespace Solrotro.Tasks
    Public Class SelectSmartViewViewModel
        Inherits AutoSaveViewModelBase

#Region "Fields"
        Private _repository As IViewsRepository
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        Private _loadingNotificationService As ILoadingNotificationService
        ''' <summary>
        ''' Unfiltered result of the last load; _smartViews holds the subset shown for the current
        ''' mode.
        ''' </summary>
        Private _allSmartViews As List(Of SmartView) = New List(Of SmartView)
        ''' <summary>
        ''' Maps each deserialized view to the ViewUID of the stored View record it came from, so
        ''' RemoveSmartView can find the record to delete; assigned only by a successful load.
        ''' </summary>
        Private _viewKeys As Dictionary(Of SmartView, Guid)
        Private _smartViews As List(Of SmartView) = New List(Of SmartView)
        Private _smartView As SmartView
        ''' <summary>
        ''' Set by SetFilter; an unforced LoadSmartViewsAsync loads only while this is True.
        ''' </summary>
        Private _filterChanged As Boolean
        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _userEmploymentUID As Guid
        Private _getEmploymentComparrisonIdsCommand As IGetEmploymentComparissonIdsCommand
        ''' <summary>
        ''' Mode of the most recent load, reused when edit, create and remove trigger a reload.
        ''' </summary>
        Private _lastViewMode As TaskSelectionListContents = TaskSelectionListContents.Both
        Private _jsonCommand As IJSONConvertCommand
        Private _smartViewCommand As IEditSmartViewCommand
#End Region

#Region "Events"
        Public Event SmartViewChanged(sender As Object, smartView As SmartView)
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Only the repository goes through ArgumentNull; the optional services are checked for
        ''' Nothing before use, and _jsonCommand is checked by LoadSmartViewsAsync before
        ''' BuildAllSmartViews runs.
        ''' </summary>
        Public Sub New(repository As IViewsRepository, userEmploymentUID As Guid, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationSerice As IViewModelStringsService = Nothing, Optional loadingNotificationService As ILoadingNotificationService = Nothing, Optional jsonCommand As IJSONConvertCommand = Nothing, Optional editSmartViewCommand As IEditSmartViewCommand = Nothing, Optional getEmploymentComparrisonIdsCommand As IGetEmploymentComparissonIdsCommand = Nothing)
            _repository = Me.ArgumentNull(repository, NameOf(repository), ".ctor")
            _exceptionHandler = exceptionHandler
            _localizationService = localizationSerice
            _loadingNotificationService = loadingNotificationService
            _jsonCommand = jsonCommand
            _smartViewCommand = editSmartViewCommand
            _getEmploymentComparrisonIdsCommand = getEmploymentComparrisonIdsCommand
            SetFilter(userEmploymentUID, businesses, departments)
        End Sub
#End Region

#Region "Properties"
        Public Property SmartViews As List(Of SmartView)
            Get
                Return _smartViews
            End Get
            Set(value As List(Of SmartView))
                If Not Object.Equals(_smartViews, value) Then
                    _smartViews = value
                    OnPropertyChanged(NameOf(SmartViews))
                    ' Matching is by ViewUID rather than instance because each reload deserializes
                    ' new objects; if the old ViewUID is still present, its new instance is
                    ' selected, otherwise the first item, or Nothing for an empty list.
                    If _smartView IsNot Nothing AndAlso _smartViews.Select(Function(s) s.ViewUID).Contains(_smartView.ViewUID) Then
                        SmartView = _smartViews.First(Function(s) s.ViewUID = _smartView.ViewUID)
                        Return
                    End If
                    SmartView = _smartViews.FirstOrDefault()
                End If
            End Set
        End Property

        Public Property SmartView As SmartView
            Get
                Return _smartView
            End Get
            Set(value As SmartView)
                If Not Object.Equals(_smartView, value) Then
                    _smartView = value
                    OnPropertyChanged(NameOf(SmartView))
                    ' The two derived properties depend on _smartView, so bindings are told to
                    ' re-read them together with the selection.
                    OnPropertyChanged(NameOf(IsSmartViewSelected))
                    OnPropertyChanged(NameOf(UseBucketGrouping))
                    ' Listeners receive the new value, which can be Nothing when the displayed
                    ' list is empty.
                    RaiseEvent SmartViewChanged(Me, value)
                End If
            End Set
        End Property

        Public ReadOnly Property IsSmartViewSelected As Boolean
            Get
                Return _smartView IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property UseBucketGrouping As Boolean
            Get
                Return _smartView IsNot Nothing AndAlso _smartView.TaskGrouping = TaskGroupings.Buckets
            End Get
        End Property
#End Region

#Region "Methods"
        Public Sub SetFilter(userEmploymentUID As Guid, businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid))
            _userEmploymentUID = userEmploymentUID
            ' Nothing is replaced by empty arrays so the ViewFilter built in BuildAllSmartViews
            ' always gets a collection.
            _businesses = If(businesses, New Guid() {})
            _departments = If(departments, New Guid() {})
            _filterChanged = True
        End Sub

        Public Sub SetDisplaySmartViews(mode As TaskSelectionListContents)
            ' Views marked Both appear in every mode; any other view appears only when its
            ' TaskSelection equals the requested mode, and ordering is by SortId, then Name.
            SmartViews = _allSmartViews.Where(Function(s) s.TaskSelection = mode OrElse s.TaskSelection = TaskSelectionListContents.Both).OrderBy(Function(s) s.SortId).ThenBy(Function(s) s.Name).ToList()
        End Sub

        Public Sub SetVisibleSmartView(id As Guid)
            ' Only the displayed list is searched, so an id hidden by the current mode, or
            ' unknown, leaves the selection unchanged.
            Dim view As SmartView = _smartViews.FirstOrDefault(Function(s) s.ViewUID = id)
            If view IsNot Nothing Then
                SmartView = view
            End If
        End Sub

        Private Function BuildAllSmartViews() As Dictionary(Of SmartView, Guid)
            ' The query is limited to smart-view records within the user's employment, businesses
            ' and departments.
            Dim allViews As IEnumerable(Of View) = _repository.GetViews(New ViewFilter() With {.Businesses = _businesses, .Departments = _departments, .Employments = {_userEmploymentUID}, .Types = {HumanResourcesEnums.ViewTypes.SmartView}})
            ' Falls back to just the user's own ID when the command is absent or returns Nothing.
            Dim employmentIDs As IEnumerable(Of Guid) = If(_getEmploymentComparrisonIdsCommand?.GetEmploymentComparissonIds(_userEmploymentUID), New Guid() {_userEmploymentUID})
            ' A view passes when a non-empty Employments or Teams list shares an ID with
            ' employmentIDs, and both lists are checked against the same IDs; if both lists are
            ' empty, both Let values are True and the view passes. For example, Employments {A},
            ' no Teams and IDs {B} make both values False, so the view is dropped.
            Dim deserializedViews = From view In allViews
                                    Where view.SerializationType = HumanResourcesEnums.ViewSerializations.Json
                                    Select view, smartView = _jsonCommand.Deserialize(Of SmartView)(view.ViewData)
                                    Let employmentOK = If(smartView.Employments IsNot Nothing AndAlso smartView.Employments.Count > 0, smartView.Employments.Intersect(employmentIDs).Any(), Not (smartView.Teams IsNot Nothing AndAlso smartView.Teams.Count > 0))
                                    Let teamOK = If(smartView.Teams IsNot Nothing AndAlso smartView.Teams.Count > 0, smartView.Teams.Intersect(employmentIDs).Any(), Not (smartView.Employments IsNot Nothing AndAlso smartView.Employments.Count > 0))
                                    Where employmentOK OrElse teamOK
            ' Keys are the deserialized SmartView instances, which later lookups by _smartView
            ' depend on.
            Return deserializedViews.ToDictionary(Function(s) s.smartView, Function(s) s.view.ViewUID)
        End Function
#End Region

#Region "Commands"
        Public Async Function LoadSmartViewsAsync(mode As TaskSelectionListContents, Optional forceReload As Boolean = False) As Task
            ' Without a JSON converter nothing can be deserialized, so the method returns before
            ' touching the busy state.
            If _jsonCommand Is Nothing OrElse (Not forceReload AndAlso Not _filterChanged) Then
                Return
            End If
            ' The mode is stored before the attempt, so later reloads use it even if this load
            ' fails.
            _lastViewMode = mode
            Try
                BusyOperations += 1
                _loadingNotificationService?.StartLoading(Me, Nothing)
                ' The query and deserialization run off the calling thread; after the await,
                ' results are assigned to the lists and properties.
                Dim views As Dictionary(Of SmartView, Guid) = Await Task.Factory.StartNew(AddressOf BuildAllSmartViews)
                _allSmartViews = views.Select(Function(s) s.Key).ToList()
                _viewKeys = views
                SetDisplaySmartViews(mode)
            Catch ex As Exception
                ' Any failure is reported with the localized message, and the existing lists keep
                ' their previous contents.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSmartViews)
            Finally
                ' Decrements and ends the loading notice in Finally so they balance the start even
                ' when loading throws.
                BusyOperations -= 1
                _loadingNotificationService?.EndLoading(Me)
            End Try
        End Function

        Public Async Sub EditSelectedSmartView()
            'tracking here to restore selection after editing
            Dim selectedSmartViewID As Guid = Nothing
            ' As an Async Sub this cannot be awaited; the ID is captured first because the reload
            ' replaces the selected instance.
            If _smartViewCommand IsNot Nothing AndAlso IsSmartViewSelected Then
                selectedSmartViewID = _smartView.ViewUID
                If _smartViewCommand.EditSmartView(_smartView) Then
                    Await LoadSmartViewsAsync(_lastViewMode, True)
                    Dim newSmartView As SmartView = _smartViews.FirstOrDefault(Function(s) s.ViewUID = selectedSmartViewID)
                    ' If the edited view is no longer displayed, the selection chosen by the
                    ' SmartViews setter during the reload stays.
                    SmartView = If(newSmartView, _smartView)
                End If
            End If
        End Sub

        Public Async Sub CreateSmartView()
            ' Reloads only when the command reports that a view was created.
            If _smartViewCommand IsNot Nothing AndAlso _smartViewCommand.CreateSmartView() Then
                Await LoadSmartViewsAsync(_lastViewMode, True)
            End If
        End Sub

        Public Async Sub RemoveSmartView()
            If IsSmartViewSelected Then
                Dim smartViewID As Guid
                ' The stored record's ID comes from _viewKeys, which the last load filled, keyed
                ' by the selected instance.
                If _viewKeys.TryGetValue(_smartView, smartViewID) AndAlso smartViewID <> Nothing Then
                    Dim storedView As View = _repository.GetView(smartViewID)
                    ' Stops without reloading when the stored record no longer exists.
                    If storedView Is Nothing Then
                        Return
                    End If
                    _repository.Delete(storedView)
                    ' OnSaveChanges is called after Delete and before the forced reload that
                    ' refreshes the list.
                    OnSaveChanges()
                    Await LoadSmartViewsAsync(_lastViewMode, True)
                End If
            End If
        End Sub
#End Region
    End Class
End Namespace
