' Lets the user pick teams, narrowed by business. LoadDataAsync fetches teams and businesses on a
' background task, keeps the full team list, then assigns Businesses. That setter selects the
' first business, which rebuilds Teams through SetTeams as FilterData rows keyed by team UID. In
' multi-select mode the choice is each row's IsSelected flag, watched through handlers the Teams
' setter attaches; in single-select mode it is FocusedTeam. SelectedTeams maps the choice back to
' loaded Team objects, and HasTeamSelected reports whether one exists.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Threading.Tasks

Imports ViewModels.Organization.Queries

Imports Models.Assignment
Imports Models.Common
Imports Models.Organization
Imports Models.Repositories
Imports ViewModels.Services
Imports Business = Models.Assignment.Business


Namespace Organization
  Partial Public Class SelectTeamViewModel
    Inherits ViewModelBase

#Region "Fields"
    Private _teamsRepository As IGenericRepository(Of Team)
    Private _businessesRepository As IBusinessesRepository
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService

    Private _isSingleSelect As Boolean

    ''' <summary>
    ''' Starts as an empty collection rather than Nothing, so readers see an empty list before
    ''' loading.
    ''' </summary>
    Private _businesses As ReadOnlyCollection(Of Business) = New ReadOnlyCollection(Of Business)(Array.Empty(Of Business)())
    Private _selectedBusinessUID As Guid
    ''' <summary>
    ''' Full team list from the last successful load, in SortId then Name order; while it is
    ''' Nothing, SetTeams and SelectedTeams treat it as having no teams.
    ''' </summary>
    Private _allTeams As List(Of Team)

    Private _teams As ReadOnlyCollection(Of FilterData(Of Guid))
    Private _focusedTeam As FilterData(Of Guid)
    ''' <summary>
    ''' Business UIDs passed to both repository reads; Nothing is allowed and BusinessTeamsQuery
    ''' turns it into an empty list.
    ''' </summary>
    Private _filterBusinesses As IEnumerable(Of Guid)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Only the two repositories are required. A missing exception handler or localization service
    ''' is skipped through ?. when loading fails. No data is loaded until LoadDataAsync is called.
    ''' </summary>
    Public Sub New(teamsRepository As IGenericRepository(Of Team),
                   businessesRepository As IBusinessesRepository,
                   filterBusinesses As IEnumerable(Of Guid),
                   Optional isSingleSelect As Boolean = False,
                   Optional exceptionHandler As IExceptionHandler = Nothing,
                   Optional localizationService As IViewModelStringsService = Nothing)
      If teamsRepository Is Nothing Then Throw New ArgumentNullException(NameOf(teamsRepository))
      If businessesRepository Is Nothing Then Throw New ArgumentNullException(NameOf(businessesRepository))

      _teamsRepository = teamsRepository
      _businessesRepository = businessesRepository
      _isSingleSelect = isSingleSelect
      _exceptionHandler = exceptionHandler
      _localizationService = localizationService
      _filterBusinesses = filterBusinesses
    End Sub
#End Region

#Region "Properties"
    Public Property Businesses As ReadOnlyCollection(Of Business)
      Get
        Return _businesses
      End Get
      Private Set(value As ReadOnlyCollection(Of Business))
        If Object.Equals(_businesses, value) = False Then
          _businesses = value
          OnPropertyChanged("Businesses")
          ' A newly built collection is a different instance, so each load reselects its first
          ' business, or Guid.Empty when the list is empty; that assignment rebuilds Teams.
          SelectedBusinessUID = If(_businesses?.FirstOrDefault()?.BusinessUID, Guid.Empty)
        End If
      End Set
    End Property

    Public Property SelectedBusinessUID As Guid
      Get
        Return _selectedBusinessUID
      End Get
      Set(value As Guid)
        If _selectedBusinessUID <> value Then
          _selectedBusinessUID = value
          OnPropertyChanged("SelectedBusinessUID")
        End If

        ' SetTeams runs even when the value is unchanged, so reassigning the same business still
        ' rebuilds Teams and clears every row's IsSelected.
        SetTeams()
      End Set
    End Property

    Public Property Teams As ReadOnlyCollection(Of FilterData(Of Guid))
      Get
        Return _teams
      End Get
      Private Set(value As ReadOnlyCollection(Of FilterData(Of Guid)))
        If Object.Equals(_teams, value) = False Then
          ' Handlers are detached from the old rows first, so discarded rows stop raising
          ' HasTeamSelected changes.
          If _teams IsNot Nothing Then
            For Each item In _teams
              RemoveHandler item.IsSelectedChanged, AddressOf Team_IsSelectedChanged
            Next
          End If
          _teams = value
          OnPropertyChanged("Teams")
          OnPropertyChanged("HasTeamSelected")
          If _teams IsNot Nothing Then
            For Each item In _teams
              AddHandler item.IsSelectedChanged, AddressOf Team_IsSelectedChanged
            Next
          End If
        End If
      End Set
    End Property

    Public ReadOnly Property HasTeamSelected As Boolean
      Get
        ' Single-select counts only the focused row. Multi-select needs at least one row with
        ' IsSelected, and a Nothing Teams list gives False.
        If _isSingleSelect AndAlso _focusedTeam Is Nothing Then Return False
        Return If(_isSingleSelect, True, If(_teams?.Any(Function(x) x.IsSelected), False))
      End Get
    End Property


    Public ReadOnly Property SelectedTeams As IEnumerable(Of Team)
      Get
        If _isSingleSelect Then
          If _focusedTeam Is Nothing OrElse _allTeams Is Nothing Then
            Return Array.Empty(Of Team)()
          End If

          ' If the focused UID is not among _allTeams, FirstOrDefault puts the default Team value
          ' into this one-element array.
          Return {_allTeams.FirstOrDefault(Function(x) x.TeamUID = _focusedTeam.Value)}
        Else
          If _teams Is Nothing OrElse _allTeams Is Nothing Then Return Array.Empty(Of Team)()

          ' This query is re-run for each team, but ToList fixes the result, so later checkbox
          ' changes don't alter what was returned.
          Dim selectedTeamUIDs As IEnumerable(Of Guid) = _teams.Where(Function(x) x.IsSelected).Select(Function(x) x.Value)
          Return _allTeams.Where(Function(x) selectedTeamUIDs.Contains(x.TeamUID)).ToList
        End If
      End Get
    End Property

    Public Property FocusedTeam As FilterData(Of Guid)
      Get
        Return _focusedTeam
      End Get
      Set(value As FilterData(Of Guid))
        If Object.Equals(_focusedTeam, value) = False Then
          _focusedTeam = value
          OnPropertyChanged(NameOf(FocusedTeam))
          ' Single-select mode bases HasTeamSelected on the focused row, so it is raised here too.
          OnPropertyChanged("HasTeamSelected")
        End If
      End Set
    End Property
#End Region

#Region "Methods"


    Private Sub SetTeams()
      ' With no loaded teams, Teams becomes an empty collection, never Nothing.
      If _allTeams Is Nothing OrElse _allTeams.Count = 0 Then
        Teams = New ReadOnlyCollection(Of FilterData(Of Guid))(Array.Empty(Of FilterData(Of Guid))())
        Return
      End If

      ' Business filtering applies only when businesses exist. Example: with business A selected,
      ' teams of A and teams with Guid.Empty show, and teams of B are hidden; with no businesses
      ' loaded, every team shows.
      Dim hasBusinesses As Boolean = If(_businesses IsNot Nothing AndAlso _businesses.Count > 0, True, False)
      Dim filteredTeams = _allTeams.Where(Function(team) hasBusinesses = False OrElse
                                                          (hasBusinesses AndAlso (team.BusinessUID = Guid.Empty OrElse team.BusinessUID = _selectedBusinessUID)))

      ' Each row starts unselected and carries the team UID as Value, which SelectedTeams uses to
      ' find the Team again.
      Dim items As List(Of FilterData(Of Guid)) = filteredTeams.Select(Function(team) New FilterData(Of Guid)() With {
                                         .Color = team.Color,
                                         .IsSelected = False,
                                         .Name = team.Name,
                                         .ShortName = team.Shortname,
                                         .Value = team.TeamUID}).ToList()
      Teams = New ReadOnlyCollection(Of FilterData(Of Guid))(items)
    End Sub

    Private Sub Team_IsSelectedChanged()
      ' Any row's IsSelectedChanged lands here, so multi-select views re-read HasTeamSelected.
      OnPropertyChanged("HasTeamSelected")
    End Sub

#End Region

#Region "Async Methods"
    ''' <summary>
    ''' Reads teams, then businesses, in sequence on the calling thread; LoadDataAsync calls it on a
    ''' worker task.
    ''' </summary>
    Private Function GetData() As Tuple(Of List(Of Team), ReadOnlyCollection(Of Business))
      Return New Tuple(Of List(Of Team), ReadOnlyCollection(Of Business))(GetTeams(), GetBusinesses())
    End Function

    Private Function GetBusinesses() As ReadOnlyCollection(Of Business)
      ' Sorted by SortId, then Name, so the business the Businesses setter picks first has the
      ' lowest SortId.
      Dim items = _businessesRepository.GetBusinesses(_filterBusinesses, False, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList
      Return New ReadOnlyCollection(Of Business)(items)
    End Function

    Private Function GetTeams() As List(Of Team)
      Dim query As New BusinessTeamsQuery(_filterBusinesses, False)

      ' Deleted teams are excluded; rows keep the SortId then Name order in SetTeams.
      Return _teamsRepository.GetItems(query).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList
    End Function

    Public Async Function LoadDataAsync() As Task
      Try
        ' IsBusy stays True for the whole load and is reset in Finally even on error.
        IsBusy = True
        ' First load the filter data here
        Dim tpl = Await Task.Factory.StartNew(Function() GetData())
        ' _allTeams must be set before Businesses, because the Businesses setter triggers
        ' SetTeams, which reads _allTeams; in reverse order Teams would be built from the previous
        ' list.
        Me._allTeams = tpl.Item1
        Me.Businesses = tpl.Item2

      Catch ex As Exception
        ' When the fetch fails, the error goes to the handler if one was given and is otherwise
        ' swallowed; _allTeams and Businesses keep their earlier values.
        _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
      Finally
        IsBusy = False
      End Try
    End Function

#End Region

  End Class
End Namespace
