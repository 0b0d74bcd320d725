' Backs a picker that lists employments for selection, either one at a time or several at once.
' The constructor stores a context factory and filter sets, and LoadDataAsync queries matching
' employments on a background task and swaps them into Employments. In multiselect mode it then
' subscribes to each item's IsSelectedChanged so that HasSelectedEmployment follows the
' checkboxes. LoadEmploymentTeamsAsync fills a team filter for the user's own employment, and
' changing SelectedTeam or DisplayForeign starts a reload whose query reads the current team and
' foreign flag. Callers read the outcome through GetSelectedEmployments or
' GetSelectedEmploymentIds, which follow the mode.
Imports System.Data.Entity
Imports Models.Common
Imports ViewModels.Services
Imports Lorvator.DataModels.HumanResources

Namespace Employments.Multiselect
    Partial Public Class EmploymentMultiSelectViewModel
        Inherits ViewModelBase
        Private _localizationService As IViewModelStringsService = Nothing
        Private _exceptionHandler As IExceptionHandler = Nothing
        ''' <summary>
        ''' Employment whose team assignments feed the team filter in LoadEmploymentTeamsAsync.
        ''' </summary>
        Private _userEmploymentUID As Guid

        Public Sub New(contextFactory As Func(Of Entities),
                        factories As IEnumerable(Of Guid),
                        departments As IEnumerable(Of Guid),
                        employmentsToHide As IEnumerable(Of Guid),
                        allowForeign As Boolean,
                        mode As Modes,
                        userEmploymentUID As Guid,
                        Optional show As IEnumerable(Of Guid) = Nothing,
                        Optional exceptionHandler As IExceptionHandler = Nothing,
                        Optional localizationService As IViewModelStringsService = Nothing)
            ' The factory is required because every query opens its own short-lived context
            ' through it.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
            ' Null filter sets become empty arrays, so GetEmployments can call ToList and Contains
            ' on them without null checks.
            _factories = If(factories, New Guid() {})
            _departments = If(departments, New Guid() {})
            _hideEmployments = If(employmentsToHide, New Guid() {})
            _showEmployments = If(show, New Guid() {})
            _allowForeign = allowForeign
            ' The foreign display starts on exactly when it is allowed, and the DisplayForeign
            ' setter can change it afterwards.
            _displayForeign = allowForeign
            _mode = mode
            _userEmploymentUID = userEmploymentUID
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
        End Sub

        Private _mode As Modes
        Public ReadOnly Property Mode As Modes
            Get
                Return _mode
            End Get
        End Property

#Region "employments"
        Private _employments As List(Of Employment)
        Public Property Employments As List(Of Employment)
            Get
                Return _employments
            End Get
            Private Set
                If Not Object.Equals(_employments, Value) Then
                    _employments = Value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _selectedEmployment As Employment
        Public Property SelectedEmployment As Employment
            Get
                Return _selectedEmployment
            End Get
            Set
                If Not Object.Equals(_selectedEmployment, Value) Then
                    _selectedEmployment = Value
                    OnPropertyChanged()

                    ' Only single selection ties HasSelectedEmployment to this property; in
                    ' multiselect mode the IsSelectedChanged handlers drive it instead.
                    If _mode = Modes.Singleselect Then
                        HasSelectedEmployment = Value IsNot Nothing
                    End If
                End If
            End Set
        End Property
#End Region

#Region "team"
        ''' <summary>
        ''' Starts as an empty list so bindings have something to show before
        ''' LoadEmploymentTeamsAsync has run.
        ''' </summary>
        Private _employmentTeams As List(Of FilterData(Of Guid)) = New List(Of FilterData(Of Guid))
        Public Property EmploymentTeams As List(Of FilterData(Of Guid))
            Get
                Return _employmentTeams
            End Get
            Private Set
                If Not Object.Equals(_employmentTeams, Value) Then
                    _employmentTeams = Value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _selectedTeam As Guid
        Public Property SelectedTeam As Guid
            Get
                Return _selectedTeam
            End Get
            Set(value As Guid)
                If Not Object.Equals(_selectedTeam, value) Then
                    _selectedTeam = value
                    OnPropertyChanged()

                    ' The team's employments are selected in the reloaded list, once the reload
                    ' has ended. Guid.Empty is the "Alle" entry, which does not select every employment.
                    Dim reloadAndSelect = Async Sub()
                                              Await LoadDataAsync()
                                              If value <> Guid.Empty Then SetAllEmploymentsSelectedState(True)
                                          End Sub
                    reloadAndSelect()
                End If
            End Set
        End Property
#End Region

        Private _allowForeign As Boolean
        Public ReadOnly Property AllowForeign As Boolean
            Get
                Return _allowForeign
            End Get
        End Property

        ''' <summary>
        ''' Records whether the current _employments items are subscribed, so handlers are never
        ''' attached twice or removed when none were attached.
        ''' </summary>
        Private _hasHandlers As Boolean

        Private Sub AddHandlers()
            ' In single-select mode no handlers are attached, so changing IsSelected there leaves
            ' HasSelectedEmployment unchanged.
            If _employments Is Nothing OrElse _mode <> Modes.Multiselect OrElse _hasHandlers Then Return
            For Each employment In _employments
                AddHandler employment.IsSelectedChanged, AddressOf Employment_IsSelectedChanged
            Next
            _hasHandlers = True
        End Sub

        Private Sub RemoveHandlers()
            If _employments Is Nothing OrElse _mode <> Modes.Multiselect OrElse Not _hasHandlers Then Return
            For Each employment In _employments
                RemoveHandler employment.IsSelectedChanged, AddressOf Employment_IsSelectedChanged
            Next
            _hasHandlers = False
        End Sub

#Region "Foreign"
        Private _displayForeign As Boolean = False
        Public Property DisplayForeign As Boolean
            Get
                Return _displayForeign
            End Get
            Set
                If _displayForeign <> Value Then
                    _displayForeign = Value
                    OnPropertyChanged()
                    ' The reload is fire-and-forget; GetEmployments reads _displayForeign when it
                    ' runs, so it picks up the new value.
                    TryLoadEmploymentsAsync()
                End If
            End Set
        End Property
#End Region

        Private Function GetEmploymentIdsFromTeam() As IEnumerable(Of Guid)
            Try
                Using ctx = _contextFactory.Invoke()
                    ctx.SetAsReadOnly()
                    ' The connection is opened before the Guid.Empty check, so even the "Alle"
                    ' case creates and disposes a context.
                    ctx.Database.Connection.Open()

                    ' Guid.Empty yields an empty list, and GetEmployments treats an empty list as
                    ' "no team filter".
                    If _selectedTeam = Guid.Empty Then Return New List(Of Guid)

                    ' ToList reads all rows while the context is still open, because the Using
                    ' block disposes it when the method returns.
                    Return (From s In ctx.ADR_TeamZuordnungenSet Where _selectedTeam = s.TeamUID Select s.BeschäftigungUID).ToList().Select(Function(x) x)
                End Using

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(GetEmploymentIdsFromTeam))
                ' Nothing marks a failed read, and GetEmployments turns it into an empty
                ' employment list rather than an unfiltered one.
                Return Nothing
            End Try
        End Function

        Private Sub Employment_IsSelectedChanged(sender As Employment)
            If Not sender.IsSelected Then
                ' On deselect, the whole list is scanned for any other selected item. With two
                ' items checked, unchecking one keeps True; unchecking the last gives False.
                HasSelectedEmployment = _employments.FirstOrDefault(Function(x) x.IsSelected) IsNot Nothing
            Else
                HasSelectedEmployment = True
            End If
        End Sub

        Public Sub SetAllEmploymentsSelectedState(state As Boolean)
            ' In multiselect mode each assignment raises IsSelectedChanged, so
            ' HasSelectedEmployment updates item by item.
            For Each employment In _employments
                employment.IsSelected = state
            Next
        End Sub

        Private _hasSelectedEmployment As Boolean
        Public Property HasSelectedEmployment As Boolean
            Get
                Return _hasSelectedEmployment
            End Get
            Private Set
                If _hasSelectedEmployment <> Value Then
                    _hasSelectedEmployment = Value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Function GetSelectedEmployments() As IEnumerable(Of Employment)
            ' Before the first load there is no list, so both modes return an empty array.
            If _employments Is Nothing Then Return New Employment() {}

            If _mode = Modes.Singleselect Then
                Return If(_selectedEmployment Is Nothing, New Employment() {}, New Employment() {_selectedEmployment})
            Else
                ' Materialised into a list, so the result is a snapshot that later checkbox
                ' changes do not alter.
                Return (From x In _employments Where x.IsSelected Select x).ToList()
            End If
        End Function

        Public Function GetSelectedEmploymentIds() As IEnumerable(Of Guid)
            If _employments Is Nothing Then Return New Guid() {}

            If _mode = Modes.Singleselect Then
                Return If(_selectedEmployment Is Nothing, New Guid() {}, New Guid() {_selectedEmployment.EmploymentUID})
            Else
                Return (From x In _employments Where x.IsSelected Select x.EmploymentUID).ToList()
            End If
        End Function

        Public Async Function LoadEmploymentTeamsAsync() As Task
            Try
                ' Paired with the decrement in Finally, so the busy count stays balanced even when
                ' the query fails.
                BusyOperations += 1
                Using ctx = _contextFactory.Invoke()
                    ctx.SetAsReadOnly()
                    ctx.Database.Connection.Open()

                    ' The "Alle" entry comes first and is preselected; its Guid.Empty matches the
                    ' default SelectedTeam, which means no team filter.
                    Dim result = New List(Of FilterData(Of Guid)) From {New FilterData(Of Guid) With {.Name = "Alle", .IsSelected = True, .Value = Guid.Empty}}
                    ' Joins the user's team assignments to the teams themselves. Distinct drops a
                    ' team that appears more than once among the assignment rows.
                    result.AddRange(Await (From x In ctx.ADR_TeamZuordnungenSet Join team In ctx.FST_TeamsSet On x.TeamUID Equals team.TeamUID
                                           Where x.BeschäftigungUID = _userEmploymentUID
                                           Select New FilterData(Of Guid) With {.Color = team.Farbe,
                                                                                .Name = team.Bezeichnung,
                                                                                .ShortName = team.Kürzel,
                                                                                .Value = team.TeamUID}).Distinct().ToListAsync())

                    EmploymentTeams = result
                End Using

            Catch ex As Exception
                ' On failure EmploymentTeams keeps its previous list, starting with the empty one.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadEmploymentTeamsAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Async Sub wrapper so property setters can start a reload without awaiting it;
        ''' LoadDataAsync catches its own exceptions, so none escape here.
        ''' </summary>
        Public Async Sub TryLoadEmploymentsAsync()
            Await LoadDataAsync()
        End Sub

        Private _contextFactory As Func(Of Entities)
        Private _factories As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _hideEmployments As IEnumerable(Of Guid)
        Private _showEmployments As IEnumerable(Of Guid)

        Public Async Function LoadDataAsync() As Task
            Try
                IsBusy = True

                ' The query runs on a thread-pool task so the database work does not block the
                ' caller's thread. If it throws, the old list and its handlers stay in place.
                Dim loaded = Await Task.Factory.StartNew(Function() GetEmployments())
                ' Unsubscribe after the await, while _employments still holds the old list;
                ' RemoveHandlers walks _employments, so doing this after the swap would leave the old
                ' items subscribed, and before the await an overlapping load's list.
                RemoveHandlers()
                Employments = loaded
                ' Subscribes the new items only in multiselect mode, and only after the new list
                ' is stored.
                AddHandlers()

            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
            Finally
                ' Reset in Finally so a failed load never leaves the view busy.
                IsBusy = False
            End Try
        End Function

        ''' <summary>
        ''' The employments of the given businesses and departments; with DisplayForeign also those
        ''' of every other business and department. Employments to show are always listed and those
        ''' to hide never; a selected team keeps its members only, and a team that can't be read
        ''' lists none.
        ''' </summary>
        Private Function GetEmployments() As List(Of Employment)
            Dim teamIds = GetEmploymentIdsFromTeam()
            ' A failed team lookup lists nothing instead of falling back to every employment.
            If teamIds Is Nothing Then Return New List(Of Employment)
            Dim team = teamIds.ToList()
            ' A team with no assignment rows also gives an empty list, so byTeam is false and the
            ' query applies no team filter, as with "Alle".
            Dim byTeam = team.Count > 0
            ' The filter sets are copied into local lists so that Contains can be translated into
            ' the SQL query; the foreign flag is captured once for the same query.
            Dim factories = _factories.ToList(), departments = _departments.ToList()
            Dim hide = _hideEmployments.ToList(), show = _showEmployments.ToList()
            Dim foreign = _displayForeign

            Using ctx = _contextFactory.Invoke()
                ctx.SetAsReadOnly()
                ctx.Database.Connection.Open()

                ' Cancelled (Storno) rows and hidden ids are always excluded, even when an id is
                ' also in the show set, and the team filter applies to shown ids too. Otherwise a
                ' row passes if foreign display is on, if it is in the show set, or if both its
                ' business and its department are in the given sets.
                Dim rows = (From x In ctx.ADR_BeschäftigungenSet
                            Join a In ctx.ADRSet On x.MitarbeiterUID Equals a.MitarbeiterUID
                            Join b In ctx.FST_BetriebeSet On x.StammbetriebUID Equals b.BetriebUID
                            Join d In ctx.FST_AbteilungenSet On x.StammabteilungUID Equals d.AbteilungUID
                            Where Not x.Storno AndAlso Not hide.Contains(x.BeschäftigungUID) AndAlso
                                  (Not byTeam OrElse team.Contains(x.BeschäftigungUID)) AndAlso
                                  (foreign OrElse show.Contains(x.BeschäftigungUID) OrElse
                                   (factories.Contains(x.StammbetriebUID) AndAlso departments.Contains(x.StammabteilungUID)))
                            Order By a.Name, a.Vorname
                            Select x.BeschäftigungUID, x.Mitarbeiterkategorie, a.Name, a.Vorname, a.Kürzel, a.Geschlecht, a.PLZ, a.Ort, a.Strasse,
                                   Foto = If(a.ADR_Fotos Is Nothing, Nothing, a.ADR_Fotos.FotoKlein),
                                   Business = b.Bezeichnung, BusinessColor = b.Farbe, BusinessShort = b.Kürzel,
                                   Department = d.Bezeichnung, DepartmentColor = d.Farbe, DepartmentShort = d.Kürzel).ToList()

                ' The rows are mapped after they are read, in memory. The name is built as "Name,
                ' Vorname", so Name "A" and Vorname "B" give "A, B", and the name ordering from
                ' the query is kept.
                Return rows.Select(Function(r) New Employment With {
                    .Category = CType(r.Mitarbeiterkategorie, Global.HumanResourcesEnums.MitarbeiterKategorie),
                    .EmploymentUID = r.BeschäftigungUID,
                    .EmployeeName = $"{r.Name}, {r.Vorname}",
                    .EmployeeShortName = r.Kürzel,
                    .EmployeeFoto = r.Foto,
                    .Gender = r.Geschlecht,
                    .EmployeePostcode = r.PLZ,
                    .EmployeeCity = r.Ort,
                    .EmployeeStreet = r.Strasse,
                    .FactoryName = r.Business,
                    .FactoryColor = r.BusinessColor,
                    .FactoryShortname = r.BusinessShort,
                    .DepartmentName = r.Department,
                    .DepartmentColor = r.DepartmentColor,
                    .DepartmentShortname = r.DepartmentShort}).ToList()
            End Using
        End Function
    End Class
End Namespace
