' Searches meetings by title within a date range, limited to the given factory and department
' UIDs. A caller sets Name, StartDate and EndDate, then awaits SearchMeetingsAsync. That method
' opens a fresh context from the factory, runs GetMeetings on a worker task and publishes the
' sorted list through Meetings. Choosing a result through SelectedMeeting also updates
' IsMeetingSelected. IsBusy is set for the whole search, and any failure goes to the optional
' exception handler.
Imports System.Data.Entity
Imports Models.Meetings
Imports ViewModels.Services

Namespace Meetings
  Public Class SearchMeetingViewModel
    Inherits ViewModelBase

#Region "Fields"

    Private _name As String

    ''' <summary>
    ''' By default the range is the current week. _startDate is initialised before _endDate, so the
    ''' end is the first day plus six; if the week began on the 3rd, it ends on the 9th, giving
    ''' seven days.
    ''' </summary>
    Private _startDate As Date = GetFirstDayOfWeek(DateTime.Now).Date

    Private _endDate As Date = _startDate.AddDays(6)

    Private _meetings As IEnumerable(Of SearchMeetingResult)

    Private _selectedMeeting As SearchMeetingResult

    Private _isMeetingSelected As Boolean

    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <summary>
    ''' The constructor replaces Nothing with an empty array, so Contains is always safe. With an
    ''' empty list, only records whose UID is Guid.Empty pass that filter.
    ''' </summary>
    Private _filterFactories As IEnumerable(Of Guid)

    Private _filterDepartments As IEnumerable(Of Guid)

#End Region

#Region "Properties"

    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)

        If Not String.Equals(_name, value) Then

          _name = value
          OnPropertyChanged("Name")

        End If

      End Set
    End Property

    Public Property StartDate As Date
      Get
        Return _startDate
      End Get
      Set(value As Date)

        ' Only the date part is stored, so a later time on the same day raises no change.
        If _startDate <> value.Date Then

          _startDate = value.Date
          OnPropertyChanged("StartDate")

        End If

      End Set
    End Property

    Public Property EndDate As Date
      Get
        Return _endDate
      End Get
      Set(value As Date)

        If _endDate <> value.Date Then

          _endDate = value.Date
          OnPropertyChanged("EndDate")

        End If

      End Set
    End Property

    Public Property Meetings As IEnumerable(Of SearchMeetingResult)
      Get
        Return _meetings
      End Get
      Private Set(value As IEnumerable(Of SearchMeetingResult))

        ' Each search builds a new sequence, so this comparison normally sees a new reference and
        ' notifies.
        If Not Equals(_meetings, value) Then

          _meetings = value
          OnPropertyChanged("Meetings")

        End If

      End Set
    End Property

    Public Property SelectedMeeting As SearchMeetingResult
      Get
        Return _selectedMeeting
      End Get
      Set(value As SearchMeetingResult)

        If Not Equals(_selectedMeeting, value) Then

          _selectedMeeting = value
          OnPropertyChanged("SelectedMeeting")

          ' Kept in step with the selection, so it is raised after the SelectedMeeting
          ' notification.
          Me.IsMeetingSelected = value IsNot Nothing

        End If

      End Set
    End Property

    Public Property IsMeetingSelected As Boolean
      Get
        Return _isMeetingSelected
      End Get
      Private Set(value As Boolean)

        If _isMeetingSelected <> value Then

          _isMeetingSelected = value
          OnPropertyChanged("IsMeetingSelected")

        End If

      End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only contextFactory is required; the handler and localization service may be Nothing.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities), factories As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService)

      MyBase.New()

      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If
      _contextFactory = contextFactory

      _filterFactories = If(factories, New Guid() {})
      _filterDepartments = If(departments, New Guid() {})
      _exceptionHandler = exceptionHandler
      _localizationService = localizationService

    End Sub

#End Region

#Region "Methods"

    Private Function GetMeetings(context As Lorvator.DataModels.HumanResources.Entities) As IEnumerable(Of SearchMeetingResult)

      ' A name that is empty or only whitespace turns off the title filter.
      Dim nameFilter = Not String.IsNullOrWhiteSpace(_name)

      ' An empty site or department UID counts as unrestricted. A meeting must lie wholly inside
      ' the range. The end bound is midnight after EndDate, so meetings on EndDate match.
      Dim endBound = _endDate.AddDays(1)
      Dim query = From x In context.TermineSet
                  Where (x.BetriebUID = Guid.Empty OrElse _filterFactories.Contains(x.BetriebUID)) AndAlso
                        (x.AbteilungUID = Guid.Empty OrElse _filterDepartments.Contains(x.AbteilungUID)) AndAlso
                        x.Von >= _startDate AndAlso
                        x.Bis < endBound AndAlso
                        (Not nameFilter OrElse x.Titel.Contains(_name))

      ' ToList runs the query while the context is still open; the projection is done by the
      ' database.
      Dim list = (From x In query
                  Select New SearchMeetingResult With {
                    .EndTime = x.Bis,
                    .MeetingUID = x.TerminUID,
                    .Name = x.Titel,
                    .StartTime = x.Von
                  }).ToList()

      ' Sorting is done in memory on the loaded list, so later enumeration never reaches the
      ' disposed context. Meetings with the same start are ordered by Name.
      Return list.OrderBy(Function(x) x.StartTime).ThenBy(Function(x) x.Name)

    End Function

    Public Async Function SearchMeetingsAsync() As Task

      Try

        Me.IsBusy = True

        ' A new context is made for each search and disposed once the await has finished.
        Using context = _contextFactory()

          ' The query is read-only, so change tracking, lazy loading, proxies and save validation
          ' are switched off.
          With context.Configuration
            .AutoDetectChangesEnabled = False
            .LazyLoadingEnabled = False
            .ProxyCreationEnabled = False
            .UseDatabaseNullSemantics = False
            .ValidateOnSaveEnabled = False
          End With

          ' The query runs on a pool thread, and Meetings is assigned after the await returns.
          Me.Meetings = Await Task.Factory.StartNew(Function() Me.GetMeetings(context))

        End Using
      Catch ex As Exception

        ' Only the localized message is passed on, not the exception, and Meetings keeps its
        ' previous value.
        If _exceptionHandler IsNot Nothing Then
          _exceptionHandler.HandleException(_localizationService?.ErrorLoadingMeetings)
        End If

      Finally

        ' This runs after both success and failure, so the busy flag is always cleared.
        Me.IsBusy = False

      End Try


    End Function

#End Region

  End Class
End Namespace
