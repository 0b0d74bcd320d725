' Loads the employments that share the default business of the current user's employment, picks
' the first one, and loads that employment's absences for the chosen year so the view can bind to
' them. InitializeAsync fills the employment list. After that, setting SelectedEmployment or Year
' triggers an absence reload. Repository queries run on background tasks, while BusyOperations
' counts the loads still pending. A version counter shared by the reloads lets only the newest one
' write EmploymentAbsences.
Imports ViewModels.Services
Imports Models.Absences
Imports Models.Employees

Namespace Absences
  Partial Public Class CopyAbsencesViewModel
    Inherits ViewModelBase

    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService

    Private _repository As ICopyAbsencesUnitOfWork

    ''' <summary>
    ''' Used only to find the user's own employment, whose DefaultBusiness decides which employments
    ''' are offered.
    ''' </summary>
    Private _userEmploymentUID As Guid

    ''' <summary>
    ''' Starts at the current calendar year; absences are queried from 1 January to 31 December of
    ''' this year.
    ''' </summary>
    Private _year As Integer = Date.Today.Year
    Private _employmentAbsences As List(Of Absence) = New List(Of Absence)
    Private _employments As List(Of Employment) = New List(Of Employment)
    Private _selectedEmployment As Employment
    ''' <summary>
    ''' Raised on every reload request; a finished load applies its result only if this still equals
    ''' the value it captured.
    ''' </summary>
    Private _absencesLoadVersion As Integer

    ''' <summary>
    ''' Only repository is required; with no exceptionHandler, load errors are caught but not
    ''' reported.
    ''' </summary>
    Public Sub New(repository As ICopyAbsencesUnitOfWork, userEmploymentUID As Guid, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing)
      If repository Is Nothing Then
        Throw New ArgumentNullException("repository")
      End If
      _repository = repository
      _userEmploymentUID = userEmploymentUID
      _localizationService = localizationService
      _exceptionHandler = exceptionHandler
    End Sub

    '''<summary>The Year</summary>
    Public Property Year As Integer
      Get
        Return _year
      End Get
      Set(value As Integer)
        If _year <> value Then
          _year = value
          OnPropertyChanged("Year")
          TryLoadEmploymentAbsences()
        End If
      End Set
    End Property

    '''<summary>The Absences of the selected employment in the year</summary>
    Public Property EmploymentAbsences As IReadOnlyCollection(Of Absence)
      Get
        Return _employmentAbsences
      End Get
      Set(value As IReadOnlyCollection(Of Absence))
        If Not Equals(_employmentAbsences, value.ToList) Then
          _employmentAbsences = value.ToList
          OnPropertyChanged("EmploymentAbsences")
        End If
      End Set
    End Property

    '''<summary>The Employments of the DefaultBusiness (Veranstalter)</summary>
    Public Property Employments As IReadOnlyCollection(Of Employment)
      Get
        Return _employments
      End Get
      Set(value As IReadOnlyCollection(Of Employment))
        If Not Equals(_employments, value.ToList) Then
          _employments = value.ToList
          OnPropertyChanged("Employments")
        End If
      End Set
    End Property

    '''<summary>The selected employment.</summary>
    Public Property SelectedEmployment As Employment
      Get
        Return _selectedEmployment
      End Get
      Set(value As Employment)
        If Not Equals(_selectedEmployment, value) Then
          _selectedEmployment = value
          OnPropertyChanged("SelectedEmployment")
          ' When set to Nothing, only the version counter advances, so a pending load is discarded
          ' and the previous list stays.
          TryLoadEmploymentAbsences()
        End If
      End Set
    End Property

    '''<summary>Initializes the View Model async</summary>
    Public Async Function InitializeAsync() As Task
      ' Must be awaited before any employment is selected; until then no absences are loaded.
      Await LoadEmployments()
    End Function

    Private Async Function LoadEmployments() As Task
      Try
        ' Incremented before the first await so the busy state covers the whole load; Finally
        ' undoes it even on error.
        BusyOperations += 1

        ' If the user's own employment is not found, nothing more is loaded and Employments stays
        ' empty.
        Dim employmentLoadingTask = Task.Factory.StartNew(Function() _repository.Employments.GetEmployments({_userEmploymentUID}).FirstOrDefault)
        Dim employment = Await employmentLoadingTask
        If employment IsNot Nothing Then
          Dim employmentsQuery = New CopyAbsencesEmploymentQuery(employment.DefaultBusiness)
          Dim employmentsLoadingTask = Task.Factory.StartNew(Function() _repository.Employments.GetEmployments(employmentsQuery).ToList)
          Me.Employments = Await employmentsLoadingTask
          If _employments.Count > 0 Then
            ' Goes through the property so change notification fires and the first employment's
            ' absences get loaded.
            Me.SelectedEmployment = _employments.FirstOrDefault
          End If
        End If
      Catch ex As Exception
        If _exceptionHandler IsNot Nothing Then
          ' The ?. passes Nothing as the message when no localization service was given.
          _exceptionHandler.HandleException(_localizationService?.ErrorLoadingEmployment, ex, "LoadEmployments")
        End If
      Finally
        BusyOperations -= 1
      End Try
    End Function

    ''' <summary>
    ''' Async Sub cannot be awaited by callers, so overlapping loads are ordered by the version
    ''' check instead.
    ''' </summary>
    Private Async Sub TryLoadEmploymentAbsences()
      ' Each request supersedes any load still running; only the latest one may show its result.
      _absencesLoadVersion += 1
      Dim loadVersion = _absencesLoadVersion
      If _selectedEmployment IsNot Nothing Then
        Try
          BusyOperations += 1
          ' The lambda reads _selectedEmployment and _year when the task runs, which can be later
          ' than the request.
          Dim absencesLoadingTask = Task.Factory.StartNew(Function() _repository.Absences.GetAbsences({_selectedEmployment.EmploymentUID}, New Date(_year, 1, 1), New Date(_year, 12, 31)).ToList)
          Dim absences = Await absencesLoadingTask
          ' Example: selecting A (version 1) and then B (version 2); if A's query finishes last, 1
          ' ≠ 2, so its result is dropped.
          If loadVersion = _absencesLoadVersion Then
            Me.EmploymentAbsences = absences
          End If
        Catch ex As Exception
          If _exceptionHandler IsNot Nothing Then
            _exceptionHandler.HandleException(_localizationService?.ErrorLoadingAbsences, ex, "TryLoadEmploymentAbsences")
          End If
        Finally
          BusyOperations -= 1
        End Try
      End If
    End Sub

  End Class

End Namespace
