' Drives a reports screen: it builds a report list from enums, loads each selected report's filter
' parameters, manages a portfolio of saved report pages, exports, and renders live previews.
' Selecting a report runs SelectedReport, then TrySetReport, then TryLoadParameters, which fills
' the shared Parameters editor and raises ParametersChanged. Edits made in that editor raise its
' own ParametersChanged, which calls TryDisplayReport. EditMode switches between a single report
' and the portfolio. In portfolio mode the same editor holds the selected page's values, which are
' written back to that page before a mode or page switch, an export or a render. Previews are
' chained onto _renderTask so they run in the order they were queued.
Imports System.Threading.Tasks
Imports HumanResourcesEnums
Imports Models.Reports
Imports ViewModels.Reports

Namespace Reports
    Partial Public Class ReportViewModel

        Inherits ViewModelBase

        ''' <summary>
        ''' One editor instance is shared by both modes. In Report mode it holds the selected
        ''' report's filters; in PortfolioPage mode it holds the selected page's filters, copied in
        ''' by SetPortfolioPageParameters and out by UpdatePortfolioPageParameters.
        ''' </summary>
        Public ReadOnly Property Parameters As ReportParametersViewModel

        Private _services As Services.IServicesFactory
        Private _commands As IReportsCommandFactory
        Private _windowDependentReportsFactory As IWindowDependentReportsFactory

        ''' <summary>
        ''' Only repository is required. Members reach every other dependency through
        ''' null-conditional calls, so a missing one makes operations do nothing: with no commands,
        ''' CanPrintReport is False and no preview or export happens. The first export provider, if
        ''' any, becomes the initial selection.
        ''' </summary>
        Public Sub New(repository As IReportsUnitOfWork, Optional services As Services.IServicesFactory = Nothing, Optional commands As IReportsCommandFactory = Nothing, Optional windowDependentReportsFactory As IWindowDependentReportsFactory = Nothing, Optional displayReportAction As Action(Of Object) = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            _services = services
            _commands = commands
            _windowDependentReportsFactory = windowDependentReportsFactory
            _displayAction = displayReportAction
            Parameters = New ReportParametersViewModel(repository, services, commands)
            AddHandler Parameters.ParametersChanged, AddressOf TryDisplayReport
            _ExportProviders = _commands?.GetExportProvidersCommand()?.GetExportProvider().ToList
            _selectedExportProvider = ExportProviders?.FirstOrDefault()
            EnableHandleSubViewmodels()
        End Sub

        Private _livePreview As Boolean = False
        Public Property LivePreview As Boolean
            Get
                Return _livePreview
            End Get
            Set(value As Boolean)
                ' Only a real change acts. Switching preview on renders the current selection at
                ' once. Switching it off still calls TryDisplayReport, which then only raises
                ' DisplayingReport True and False because _livePreview is False.
                If _livePreview <> value Then
                    _livePreview = value
                    OnPropertyChanged(NameOf(LivePreview))
                    TryDisplayReport()
                End If
            End Set
        End Property

        Private _useUserOptions As Boolean = False
        Public Property UseUserOptions As Boolean
            Get
                Return _useUserOptions
            End Get
            Set(value As Boolean)
                ' Reloads the current report's parameters so TrySetDefaultParameters reapplies
                ' defaults with or without user options.
                If _useUserOptions <> value Then
                    _useUserOptions = value
                    OnPropertyChanged(NameOf(UseUserOptions))
                    TryLoadParameters()
                End If
            End Set
        End Property

        Public ReadOnly Property ExportProviders As List(Of ExportProvider)

        Private _selectedExportProvider As ExportProvider
        Private _selectedExportProviderId As Guid

        Public ReadOnly Property SelectedExportProvider As ExportProvider
            Get
                Return _selectedExportProvider
            End Get
        End Property

        ''' <summary>
        ''' The id is looked up in ExportProviders by ProviderId. An id that matches no provider, or
        ''' an empty list, leaves the selection as Nothing.
        ''' </summary>
        Public Property SelectedExportProviderId As Guid?
            Get
                Return _selectedExportProvider?.ProviderId
            End Get
            Set
                If Not Equals(Value, _selectedExportProvider?.ProviderId) Then
                    If Value.HasValue Then
                        _selectedExportProvider = ExportProviders?.FirstOrDefault(Function(s) s.ProviderId = Value.Value)
                    Else
                        _selectedExportProvider = Nothing
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ids that match no Reports member are ignored, and the check compares numeric values
        ''' only. Parameters are reloaded only in Report mode, because in PortfolioPage mode the
        ''' editor belongs to the selected page.
        ''' </summary>
        Public Sub TrySetReport(id As Integer)
            If [Enum].GetValues(GetType(HumanResourcesEnums.Reports)).Cast(Of Integer).Contains(id) Then
                _selectedReportId = CType(id, HumanResourcesEnums.Reports)
                OnPropertyChanged(NameOf(SelectedReportId))
                If _editMode = ReportEditMode.Report Then
                    TryLoadParameters()
                End If
            End If
        End Sub

        Private _selectedReport As Report
        Public Property SelectedReport As Report
            Get
                Return _selectedReport
            End Get
            Set(value As Report)
                ' Category and group entries share this list, and their Id usually fails
                ' TrySetReport, so _selectedReportId keeps its old value. For example, if report 5
                ' was selected and a group entry with Id 2 that is not a Reports value is chosen,
                ' SelectedReportId stays 5 and IsReportSelected compares 2 with 5, giving False.
                ' Setting Nothing leaves the id untouched. A preview is attempted only for a real
                ' report.
                If Not Equals(_selectedReport, value) Then
                    _selectedReport = value
                    If value IsNot Nothing Then
                        TrySetReport(value.Id)
                    End If
                    OnPropertyChanged(NameOf(SelectedReport))
                    OnPropertyChanged(NameOf(IsReportSelected))
                    OnPropertyChanged(NameOf(CanPrintReport))
                    OnReportInteractionChanged()
                    OnPropertyChanged(NameOf(CanAddReportToPortfolio))
                    If IsReportSelected Then
                        TryDisplayReport()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every name property and CanSaveParameters depend on both the selection and the edit
        ''' mode, so each is re-raised together whenever either changes.
        ''' </summary>
        Private Sub OnReportInteractionChanged()
            OnPropertyChanged(NameOf(SelectedReportName))
            OnPropertyChanged(NameOf(SelectedPortfolioPageReportName))
            OnPropertyChanged(NameOf(ReportName))
            OnPropertyChanged(NameOf(CanSaveParameters))
        End Sub

        ''' <summary>
        ''' An EditMode value outside the two known modes falls through to the localized "not
        ''' selected" text.
        ''' </summary>
        Public ReadOnly Property ReportName As String
            Get
                Select Case _editMode
                    Case ReportEditMode.Report
                        Return SelectedReportName
                    Case ReportEditMode.PortfolioPage
                        Return SelectedPortfolioPageReportName
                    Case Else
                        Return _services?.GetLocalizationService()?.NotSelected
                End Select
            End Get
        End Property

        Public ReadOnly Property SelectedReportName As String
            Get
                Return If(_selectedReport?.Name, _services?.GetLocalizationService()?.NotSelected)
            End Get
        End Property

        ''' <summary>
        ''' Builds "portfolio (page)". With no page selected this gives the localized portfolio text
        ''' with "not selected" in parentheses. With no localization service both parts are Nothing
        ''' and interpolate as empty text.
        ''' </summary>
        Private ReadOnly Property SelectedPortfolioPageReportName As String
            Get
                Dim ReportPortfolio = _services?.GetLocalizationService()?.ReportPortfolio
                Dim SelectedPage = _selectedPortfolioPage?.Name
                If SelectedPage Is Nothing Then
                    SelectedPage = _services?.GetLocalizationService()?.NotSelected
                End If
                Return $"{ReportPortfolio} ({SelectedPage})"
            End Get
        End Property

        ''' <summary>
        ''' The Id comparison is what separates a real report entry from a category or group entry
        ''' whose Id did not update SelectedReportId.
        ''' </summary>
        Public ReadOnly Property IsReportSelected As Boolean
            Get
                Return _selectedReport IsNot Nothing AndAlso _selectedReport.Id = SelectedReportId
            End Get
        End Property

        Public ReadOnly Property CanAddReportToPortfolio As Boolean
            Get
                ' Trace: with no report selected the result is False. If the portfolio or its
                ' ContainedReports is Nothing, the inner If yields True and Not gives False.
                ' Otherwise the result is True only when the report id is not yet contained.
                Return If(IsReportSelected, Not If(_portfolio?.ContainedReports?.Contains(_selectedReportId), True), False)
            End Get
        End Property

        Public ReadOnly Property CanSaveParameters As Boolean
            Get
                Return IsReportSelected AndAlso _editMode = ReportEditMode.Report
            End Get
        End Property

        Private _selectedReportId As HumanResourcesEnums.Reports
        Public ReadOnly Property SelectedReportId As HumanResourcesEnums.Reports
            Get
                Return _selectedReportId
            End Get
        End Property

        ''' <summary>
        ''' Descriptors for the resolver type of the current report or page. TryLoadParameters and
        ''' SetPortfolioPageParameters replace them.
        ''' </summary>
        Private _reportParameters As IEnumerable(Of ReportParameters)
        Public ReadOnly Property ReportParameters As IEnumerable(Of ReportParameters)
            Get
                Return _reportParameters
            End Get
        End Property

        ''' <summary>
        ''' Raised after a report's or a page's parameters have been loaded into Parameters. This is
        ''' separate from the editor's own ParametersChanged event.
        ''' </summary>
        Public Event ParametersChanged(sender As Object)

        ''' <summary>
        ''' Flat list with ParentId links. Within each category, each group's reports come before
        ''' the group entry, and the category entry follows its groups, so children always precede
        ''' their parents. Category entries leave ParentId at its default.
        ''' </summary>
        Private _reports As New List(Of Report)
        Public ReadOnly Property Reports As IEnumerable(Of Report)
            Get
                Return _reports
            End Get
        End Property

        Private _editMode As ReportEditMode = ReportEditMode.Report
        Public Property EditMode As ReportEditMode
            Get
                Return _editMode
            End Get
            Set(value As ReportEditMode)
                ' Order matters. Entering Report mode first writes the editor into the
                ' still-selected page, and only then does TryLoadParameters overwrite the editor
                ' with the report's values; reversed, the page's edits would be lost. Entering
                ' PortfolioPage mode loads the selected page into the editor, while report values
                ' are reloaded on the way back.
                If _editMode <> value Then
                    _editMode = value
                    OnPropertyChanged(NameOf(EditMode))
                    OnReportInteractionChanged()
                    Select Case _editMode
                        Case ReportEditMode.Report
                            UpdatePortfolioPageParameters()
                            TryLoadParameters()
                        Case ReportEditMode.PortfolioPage
                            SetPortfolioPageParameters()
                    End Select
                    TryDisplayReport()
                End If
            End Set
        End Property

        ''' <summary>
        ''' An integer bridge for bindings. The value is cast without a range check, so an undefined
        ''' number is stored as is and matches neither branch of the EditMode setter.
        ''' </summary>
        Public Property EditModeInt As Integer
            Get
                Return _editMode
            End Get
            Set(value As Integer)
                If Not Equals(value, CInt(_editMode)) Then
                    EditMode = CType(value, ReportEditMode)
                    OnPropertyChanged(NameOf(EditModeInt))
                End If
            End Set
        End Property

        Private _portfolio As New ReportPortfolio
        Public Property Portfolio As ReportPortfolio
            Get
                Return _portfolio
            End Get
            Set
                ' A new portfolio selects its first page, or Nothing when it is empty or Nothing.
                ' The page-changed event is raised even if that selection did not change.
                If Not Equals(_portfolio, Value) Then
                    _portfolio = Value
                    OnPropertyChanged(NameOf(Portfolio))
                    SelectedPortfolioPage = Value?.FirstOrDefault()
                    RaiseEvent SelectedPortfolioPageChanged(Me)
                End If
            End Set
        End Property
        ''' <summary>
        ''' The selected page is captured because the Portfolio setter moves the selection to the
        ''' first page after sorting by SortId. Restoring it afterwards also re-runs the save and
        ''' load steps in PortfolioPage mode, so the editor ends up showing the original page again.
        ''' </summary>
        Public Sub ReOrderPortfolio()
            Dim _selectedPage As ReportPortfolioPage = _selectedPortfolioPage
            Portfolio = New ReportPortfolio(From s In _portfolio Order By s.SortId)
            SelectedPortfolioPage = _selectedPage
            RaiseEvent SelectedPortfolioPageChanged(Me)
        End Sub

        Public Event SelectedPortfolioPageChanged(sender As Object)

        Private _selectedPortfolioPage As ReportPortfolioPage
        Public Property SelectedPortfolioPage As ReportPortfolioPage
            Get
                Return _selectedPortfolioPage
            End Get
            Set
                ' In PortfolioPage mode the editor is saved into the outgoing page before the
                ' field changes, then the incoming page is loaded. Swapping these steps would
                ' write one page's values into another page.
                If Not Equals(_selectedPortfolioPage, Value) Then
                    If _editMode = ReportEditMode.PortfolioPage Then
                        UpdatePortfolioPageParameters()
                    End If
                    _selectedPortfolioPage = Value
                    If _editMode = ReportEditMode.PortfolioPage Then
                        SetPortfolioPageParameters()
                    End If
                    OnPropertyChanged(NameOf(SelectedPortfolioPage))
                    OnPropertyChanged(NameOf(IsPortfolioPageSelected))
                    OnReportInteractionChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsPortfolioPageSelected As Boolean
            Get
                Return _selectedPortfolioPage IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Does nothing when no page is selected, which leaves both the editor and
        ''' _reportParameters as they were. Otherwise it loads descriptors for the page's report
        ''' type and pushes the page's stored values into the editor.
        ''' </summary>
        Private Sub SetPortfolioPageParameters()
            If IsPortfolioPageSelected Then
                _reportParameters = ReportParameter.GetParameters(ReportFilterResolver.GetReportResolverType(_selectedPortfolioPage.ReportId))
                _commands?.GetReportParametersCommand()?.SetParameters(_selectedPortfolioPage.Parameters, Parameters, _selectedPortfolioPage.ReportId)
                RaiseEvent ParametersChanged(Me)
            End If
        End Sub

        Private Sub UpdatePortfolioPageParameters()
            If IsPortfolioPageSelected Then
                _selectedPortfolioPage.Parameters = Parameters?.GetParameters()
            End If
        End Sub

        ''' <summary>
        ''' Nothing or an empty list shows every report. Otherwise only the listed reports remain,
        ''' and groups and categories left with no reports are dropped. For example, one visible
        ''' report yields three entries: the report, its group and its category.
        ''' </summary>
        Private Sub LoadReports(Optional visibleReports As IEnumerable(Of HumanResourcesEnums.Reports) = Nothing)
            Dim FilterVisible = visibleReports IsNot Nothing AndAlso visibleReports.Count > 0
            Dim items As New List(Of Report)
            For Each categoryId As Integer In [Enum].GetValues(GetType(ReportCategorys))
                Dim isCategoryvisible As Boolean = False
                ' Keeps only the groups that the assignment mapping places in this category.
                For Each groupId As Integer In [Enum].GetValues(GetType(ReportGroups)) _
                                          .Cast(Of ReportGroups) _
                                          .Where(Function(s) CType(EnumToEnumAssignments.Reports.GetReportGroupCategory(s), Integer) = categoryId)
                    Dim isGGroupvisible As Boolean = False
                    For Each reportId As Integer In [Enum].GetValues(GetType(HumanResourcesEnums.Reports)) _
                                                            .Cast(Of HumanResourcesEnums.Reports) _
                                                            .Where(Function(s) EnumToEnumAssignments.Reports.GetReportGroup(s) = groupId _
                                                                               AndAlso (Not FilterVisible OrElse (FilterVisible AndAlso visibleReports.Contains(s))))

                        items.Add(New Report With {.Name = _services?.GetEnumNamesService()?.GetName(CType(reportId, HumanResourcesEnums.Reports)), .Id = reportId, .ParentId = groupId})
                        isCategoryvisible = True
                        isGGroupvisible = True
                    Next
                    If isGGroupvisible Then
                        items.Add(New Report With {.Name = _services?.GetEnumNamesService()?.GetName(CType(groupId, ReportGroups)), .Id = groupId, .ParentId = categoryId})
                    End If
                Next
                If isCategoryvisible Then
                    items.Add(New Report With {.Name = _services?.GetEnumNamesService()?.GetName(CType(categoryId, ReportCategorys)), .Id = categoryId})
                End If
            Next
            ' The list is replaced before selection. Because report entries come first, the first
            ' item is a report, and selecting it loads parameters and may preview; an empty list
            ' selects Nothing.
            _reports = items
            SelectedReport = items.FirstOrDefault()
            OnPropertyChanged(NameOf(Reports))
        End Sub

        ''' <summary>
        ''' The per-report lists are always pushed into the editor. Descriptors, defaults, the
        ''' preset and the ParametersChanged event only follow when the report has a resolver type.
        ''' The preset is applied after the defaults so it overrides them.
        ''' </summary>
        Private Sub TryLoadParameters()

            Dim ReportType = ReportFilterResolver.GetReportResolverType(_selectedReportId)

            Parameters?.SetGroups(_commands?.GetGetReportGroupsCommand()?.GetGroups(_selectedReportId))
            Parameters?.SetSortCollections(_commands?.GetGetReportSortCollectionsCommand()?.GetSortCollections(_selectedReportId))
            Parameters?.SetSubreports(EnumToEnumAssignments.Reports.GetSubreports(_selectedReportId))
            Parameters?.SetSelectionItems(_selectedReportId)
            Parameters?.SetEmploymentStates(_selectedReportId)

            If ReportType IsNot Nothing Then
                _reportParameters = ReportParameter.GetParameters(ReportType)
                _commands?.GetReportParametersCommand()?.TrySetDefaultParameters(_selectedReportId, Parameters, _useUserOptions)
                If HasPreset Then
                    Parameters.SetPreset(_preset)
                End If
                RaiseEvent ParametersChanged(Me)
            End If

        End Sub

        Private _preset As ReportFilterPreset

        Public ReadOnly Property HasPreset As Boolean
            Get
                Return _preset IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The preset is stored before LoadReports because the first-report selection inside it
        ''' runs TryLoadParameters, which reapplies _preset over the defaults. The preset must not
        ''' be Nothing, since its VisibleReports is read.
        ''' </summary>
        Public Sub SetReport(preset As ReportFilterPreset)
            Parameters.SetPreset(preset)
            _preset = preset
            LoadReports(preset.VisibleReports)
        End Sub

        Public Sub SetPreset(preset As ReportFilterPreset)
            _preset = preset
            SetReport(preset)
        End Sub

        ''' <summary>
        ''' This also gates previews. It requires the factory to supply a reports command, queried
        ''' with no window factory, and a real report to be selected; this holds even in
        ''' PortfolioPage mode.
        ''' </summary>
        Public ReadOnly Property CanPrintReport As Boolean
            Get
                Return _commands?.GetReportsCommand(Nothing) IsNot Nothing AndAlso IsReportSelected
            End Get
        End Property

        Public Sub PrintReport()
            Try
                ' The counter is raised inside Try and lowered in Finally, so it stays balanced
                ' when an export fails.
                BusyOperations += 1
                If CanPrintReport Then
                    ' The editor is saved into the page first so the export includes unapplied
                    ' edits. Report mode exports one report with a parameter snapshot, while
                    ' PortfolioPage mode exports the whole portfolio.
                    If _editMode = ReportEditMode.PortfolioPage Then
                        UpdatePortfolioPageParameters()
                    End If
                    Dim reportsProviderCommand As IReportsProviderCommand = _commands.GetReportsCommand(_windowDependentReportsFactory)
                    Select Case _editMode
                        Case ReportEditMode.Report
                            reportsProviderCommand.Export(New ExportableReport With {.ReportId = _selectedReportId,
                                                                            .Parameters = Parameters.GetParameters()},
                                                SelectedExportProvider)
                        Case ReportEditMode.PortfolioPage
                            reportsProviderCommand.Export(_portfolio, SelectedExportProvider)
                    End Select
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.PrintError, ex, NameOf(PrintReport))
            Finally
                BusyOperations -= 1
            End Try
        End Sub

        ''' <summary>
        ''' Every DisplayReport call raises this event with True at the start and False in its
        ''' Finally, including calls that render nothing.
        ''' </summary>
        Public Event DisplayingReport(sender As Object, loading As Boolean)

        Private Sub OnDisplayingReport(loading As Boolean)
            RaiseEvent DisplayingReport(Me, loading)
        End Sub

        ''' <summary>
        ''' The new page copies the current report and editor values and becomes selected. Nothing
        ''' happens when no real report is selected, because GetPortfolioPage returns Nothing.
        ''' </summary>
        Public Sub AddReportToPortfolio()
            Dim Page = GetPortfolioPage()
            If Page IsNot Nothing Then
                _portfolio.Add(Page)
                SelectedPortfolioPage = Page
                RaiseEvent SelectedPortfolioPageChanged(Me)
                TryDisplayReport()
            End If
        End Sub

        Private Function GetPortfolioPage() As ReportPortfolioPage
            If Not IsReportSelected Then
                Return Nothing
            End If
            Return New ReportPortfolioPage() With {
                    .Name = _selectedReport.Name,
                    .Parameters = Parameters.GetParameters(),
                    .ReportId = _selectedReportId,
                    .SortId = GetDefaultPortfolioPageSort()}
        End Function

        ''' <summary>
        ''' Returns one past both the highest SortId and the count. With SortIds {1, 5} this gives
        ''' Max(6, 3) = 6; with {0, 0, 0} it gives Max(1, 4) = 4; an empty portfolio gives 1.
        ''' </summary>
        Private Function GetDefaultPortfolioPageSort() As Integer
            If _portfolio Is Nothing OrElse _portfolio.Count = 0 Then
                Return 1
            Else
                Return Math.Max(_portfolio.Select(Function(s) s.SortId).Max() + 1, _portfolio.Count + 1)
            End If
        End Function

        ''' <summary>
        ''' The removed page is still selected when the setter runs, so in PortfolioPage mode it
        ''' receives the editor's values first. The first remaining page, or Nothing, then becomes
        ''' selected. The event and the preview happen only while pages remain.
        ''' </summary>
        Public Sub RemovePortfolioPage()
            If IsPortfolioPageSelected Then
                _portfolio.Remove(_selectedPortfolioPage)
                SelectedPortfolioPage = _portfolio.FirstOrDefault()
                If IsPortfolioPageSelected Then
                    RaiseEvent SelectedPortfolioPageChanged(Me)
                End If
                If _portfolio.Count > 0 Then
                    TryDisplayReport()
                End If
            End If
        End Sub

        Private _displayAction As Action(Of Object)

        ''' <summary>
        ''' The tail of the render chain. It starts as a completed task so the first render begins
        ''' immediately.
        ''' </summary>
        Private _renderTask As Task = Task.FromResult(0)

        ''' <summary>
        ''' Order: the editor is initialized first, then LoadReports selects the first report and
        ''' loads its parameters. Setting EditMode to Report does nothing when the mode is already
        ''' Report, which is the default.
        ''' </summary>
        Public Async Function InitialzeAsync() As Task
            Try
                BusyOperations += 1
                Await Parameters?.InitialzeAsync()
                LoadReports(_preset?.VisibleReports)
                EditMode = ReportEditMode.Report
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.PrintError, ex, NameOf(InitialzeAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' An Async Sub lets setters and event handlers start a render without awaiting it.
        ''' DisplayReport handles its own exceptions.
        ''' </summary>
        Private Async Sub TryDisplayReport()
            Await DisplayReport()
        End Sub

        Public Async Function DisplayReport() As Task
            Try
                OnDisplayingReport(True)
                If CanPrintReport AndAlso _displayAction IsNot Nothing AndAlso _livePreview Then
                    If _editMode = ReportEditMode.PortfolioPage Then
                        UpdatePortfolioPageParameters()
                    End If
                    ' The edit mode, report id and parameters are read when the task is queued.
                    ' Renders run one after another in the order they were queued.
                    Dim mode = _editMode
                    Dim reportId = _selectedReportId
                    ' Parameters are taken as a snapshot at queue time, so edits made after this
                    ' point do not change this render.
                    Dim reportParameters = If(mode = ReportEditMode.Report, Parameters.GetParameters(), Nothing)
                    Dim portfolio = _portfolio
                    Dim displayAction = _displayAction
                    Dim command = _commands.GetReportsCommand(Nothing)
                    ' ContinueWith runs the render on the thread pool once the previous render
                    ' ends, whether that render succeeded or faulted, so one failure does not
                    ' block later renders. A failure here faults this render and reaches the
                    ' handler through the Await below.
                    Dim render As Task = _renderTask.ContinueWith(
                        Sub(previous)
                            Select Case mode
                                Case ReportEditMode.Report
                                    command.DisplayReport(reportId, reportParameters, displayAction)
                                Case ReportEditMode.PortfolioPage
                                    command.DisplayPortfolio(portfolio, displayAction)
                            End Select
                        End Sub, TaskScheduler.Default)
                    ' The chain tail is stored before awaiting, so a call that arrives in the
                    ' meantime queues after this render.
                    _renderTask = render
                    Await render
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.PrintError, ex, NameOf(DisplayReport))
            Finally
                OnDisplayingReport(False)
            End Try
        End Function

        ''' <summary>
        ''' Delegates to the editor for the currently selected report id, whatever the edit mode.
        ''' </summary>
        Public Async Function SetUserParameters() As Task
            Await Parameters.SetUserParameters(_selectedReportId)
        End Function

    End Class

End Namespace
