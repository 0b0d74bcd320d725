' Gives view models a common base that raises property-change notifications and derived list and
' busy events, finds nested view models by reflection, and reaches optional services through one
' factory. Each property setter calls OnPropertyChanged, which first raises ListContentChanged for
' every ListContentAttribute on that property and only then raises PropertyChanged. Busy state is
' a counter: BusyOperations drives IsBusy, which updates IsNotBusy and raises IsBusyChanged. A
' parent can cache its nested view models with SetMySubViewModels, and
' HandleSubViewmodelPropertyChanged then folds their IsBusy, HasChanges and BusyOperations into
' its own. Service calls quietly do nothing while no services factory has been set.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports ViewModels.Interfaces

Public MustInherit Class ViewModelBase
  Implements INotifyPropertyChanged
  Implements INotifyList

#Region "Manually fire Events"

#Region "Report"

  Public Event ReportError(message As String)

  Protected Sub OnReportError(message As String)
    RaiseEvent ReportError(message)
  End Sub

  Public Event ReportInfo(message As String)

  Protected Sub OnReportInfo(message As String)
    RaiseEvent ReportInfo(message)
  End Sub

  Public Event ReportProgress(message As String)

  Protected Sub OnReportProgress(message As String)
    RaiseEvent ReportProgress(message)
  End Sub

#End Region

#Region "IsBusy"

  ''' <summary>
  ''' Raised only by the IsBusy setter, after the PropertyChanged notifications for IsBusy and
  ''' IsNotBusy.
  ''' </summary>
  Public Event IsBusyChanged(sender As Object)

#End Region

#End Region

#Region "General Properties"

#Region "IsBusy"

  Private _isBusy As Boolean
  Public Property IsBusy As Boolean
    Get
      Return _isBusy
    End Get
    Set(value As Boolean)
      ' The guard keeps repeated assignments of the same value from raising the three
      ' notifications again.
      If value <> _isBusy Then
        _isBusy = value
        OnPropertyChanged()
        ' IsNotBusy has no setter of its own, so its change is announced here, or bound controls
        ' would keep the old value.
        OnPropertyChanged(NameOf(IsNotBusy))
        RaiseEvent IsBusyChanged(Me)
      End If
    End Set
  End Property
  Public ReadOnly Property IsNotBusy As Boolean
    Get
      Return Not _isBusy
    End Get
  End Property

  Private _busyOperations As Integer
  ''' <summary>
  ''' A counter of running operations rather than a flag, so overlapping operations don't clear each
  ''' other: going from 2 to 1 leaves IsBusy True, and only going from 1 to 0 sets it False.
  ''' </summary>
  Public Property BusyOperations As Integer
    Get
      Return _busyOperations
    End Get
    Set(value As Integer)
      If _busyOperations <> value Then
        _busyOperations = value
        OnPropertyChanged()
        IsBusy = _busyOperations > 0
      End If
    End Set
  End Property

#End Region

#Region "HasChanges"

  Private _hasChanges As Boolean
  Public Property HasChanges As Boolean
    Get
      Return _hasChanges
    End Get
    Set(value As Boolean)
      If Not _hasChanges.Equals(value) Then
        _hasChanges = value
        OnPropertyChanged()
      End If
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Two missing values count as equal, one missing value counts as different, otherwise the values
  ''' are compared.
  ''' </summary>
  Protected Function IsDifferent(current As Guid?, newValue As Guid?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

  Protected Shared Function IsDifferent(current As Date?, newValue As Date?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

  Protected Function IsDifferent(current As Integer?, newValue As Integer?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

  Protected Function IsDifferent(current As Single?, newValue As Single?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

  Protected Function IsDifferent(current As Double?, newValue As Double?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

  Protected Function IsDifferent(current As TimeSpan?, newValue As TimeSpan?) As Boolean
    If Not current.HasValue AndAlso Not newValue.HasValue Then Return False
    If Not current.HasValue AndAlso newValue.HasValue Then Return True
    If current.HasValue AndAlso Not newValue.HasValue Then Return True
    Return current.Value <> newValue.Value
  End Function

#End Region

#Region "Helper functions"

  ''' <summary>
  ''' can be used to check if parameter of method ist NULL, and throws and exception if needed
  ''' If parameter is nullable use the generic function
  ''' </summary>
  ''' <param name="value"></param>
  ''' <param name="name">name of parameter	</param>
  Protected Function ArgumentNull(value As Object, Optional name As String = Nothing) As Boolean
    ' Returns False only when it doesn't throw, so the check can sit inside a Boolean expression.
    If value Is Nothing Then Throw New ArgumentNullException(name, $"Parameter can not be null: {name}")
    Return False
  End Function
  ''' <summary>
  ''' can be used to check if parameter of method is NULL, and throws and exception if needed.
  ''' Also returns the value and makes it possible to convert undefined Objects to typed object
  ''' </summary>
  ''' <typeparam name="T"></typeparam>
  ''' <param name="value"></param>
  ''' <param name="name"></param>
  ''' <param name="callMember"></param>
  Protected Function ArgumentNull(Of T)(value As T, Optional name As String = Nothing, <Runtime.CompilerServices.CallerMemberName> Optional callMember As String = Nothing) As T
    If value Is Nothing Then
      ' Without a name the type name becomes the parameter name, so ArgumentNull(Of String)(x)
      ' reports "String", and the caller's member name leads the message.
      Dim n = If(name, GetType(T).Name)
      Throw New ArgumentNullException(n, $"{callMember}: Parameter can not be null: {n}")
    End If
    Return value
  End Function

  Public Shared Function GetCuttedString(value As String, maxLength As Integer) As String
    ' Blank or Nothing text comes back unchanged; otherwise "abcdef" with a maxLength of 3 yields
    ' "abc".
    If String.IsNullOrWhiteSpace(value) OrElse
       value.Length <= maxLength Then
      Return value
    End If
    Return value.Substring(0, maxLength)
  End Function

  Protected Function GetNullableGuid(value As Guid) As Guid?
    ' Guid.Empty is treated as no value, so callers store Nothing instead of an empty id.
    If value = Guid.Empty Then Return Nothing
    Return value
  End Function

  Protected Function GetNullableGuid(value As Guid?) As Guid?
    If Not value.HasValue OrElse value.Value = Guid.Empty Then Return Nothing
    Return value
  End Function

  ''' <summary>
  ''' Weeks start on Monday and the time is dropped: a Sunday at 15:30 goes back 6 days to that
  ''' week's Monday at midnight.
  ''' </summary>
  Public Shared Function GetFirstDayOfWeek(day As Date) As Date
    Select Case day.DayOfWeek
      Case DayOfWeek.Friday
        Return day.Date.AddDays(-4)
      Case DayOfWeek.Monday
        Return day.Date
      Case DayOfWeek.Saturday
        Return day.Date.AddDays(-5)
      Case DayOfWeek.Sunday
        Return day.Date.AddDays(-6)
      Case DayOfWeek.Thursday
        Return day.Date.AddDays(-3)
      Case DayOfWeek.Tuesday
        Return day.Date.AddDays(-1)
      Case DayOfWeek.Wednesday
        Return day.Date.AddDays(-2)
      Case Else
        Return day
    End Select
  End Function

  Public Shared Function GetLastDayOfWeek(day As Date) As Date
    ' The result is Sunday at midnight, so times later that Sunday come after it.
    Return GetFirstDayOfWeek(day).AddDays(6)
  End Function

  Protected Shared Function GetFirstDayOfMonth(day As Date) As Date
    Return New Date(day.Year, day.Month, 1)
  End Function

  Protected Shared Function GetLastDayOfMonth(day As Date) As Date
    Return New Date(day.Year, day.Month, Date.DaysInMonth(day.Year, day.Month))
  End Function

  Protected Shared Function GetCalendarWeek(day As Date) As Integer
    ' A week belongs to the year that holds at least four of its days, so the first days of
    ' January can count as week 52 or 53 of the previous year.
    Return CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(day, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
  End Function

  ''' <summary>
  ''' returns value of date, but time of time
  ''' </summary>
  ''' <param name="date"></param>
  ''' <param name="time"></param>
  ''' <returns></returns>
  Protected Function AddTimeToDate([date] As Date, time As Date) As Date
    ' Milliseconds are dropped and the result has an unspecified DateTimeKind.
    Return New Date([date].Year, [date].Month, [date].Day, time.Hour, time.Minute, time.Second)
  End Function

  ''' <summary>
  ''' rounds minutes down to multiples of 5
  ''' </summary>
  ''' <param name="timeSpan"></param>
  ''' <returns></returns>
  Protected Function RoundTimeSpan(timeSpan As TimeSpan) As TimeSpan
    Dim remainder As Integer
    ' DivRem truncates, so 1:37:45 becomes 1:35:00 and seconds are dropped; a negative span of -37
    ' minutes becomes -35.
    Dim minutes As Integer = Math.DivRem(timeSpan.Minutes, 5, remainder) * 5
    Return New TimeSpan(timeSpan.Days, timeSpan.Hours, minutes, 0)
  End Function

  Protected Function GetDateAverage(firstDate As Date, secondDate As Date) As Date
    Dim diff As TimeSpan = secondDate.Subtract(firstDate)
    ' The tick difference is halved as a Double and then rounded by CLng, so a 3-tick gap becomes
    ' a 2-tick half; a second date earlier than the first gives a negative half and still lands in
    ' the middle.
    Dim half As New TimeSpan(CLng(diff.Ticks / 2))
    Return firstDate.Add(half)
  End Function

  Protected Function GetDateWithoutMinutes([date] As Date) As Date
    ' Drops seconds as well as minutes, so 14:59:59 becomes 14:00:00.
    Return New Date([date].Year, [date].Month, [date].Day, [date].Hour, 0, 0)
  End Function

#End Region

#Region "Property Changed Notification"

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' CallerMemberName fills in the setter's property name, so setters call this without arguments.
  ''' </summary>
  Protected Overridable Sub OnPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
    CheckAttributes(propertyName)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
  End Sub

#End Region

#Region "State machine"

#Region "Activate a state"

#End Region

#End Region

#Region "Public / Private Shared Functions"


#End Region

#Region "Required properties for interface"

  Public Event ListContentChanged(sender As Object, listIdentifier As String) Implements INotifyList.ListContentChanged

  Public Event FocusItemChanged(sender As Object, listIdentifier As String, item As Object) Implements INotifyList.FocusItemChanged


#End Region

#Region "List Content Notification"

  Private Sub CheckAttributes(propertyName As String)
    ' Finds the property by name on the runtime type; an unknown or Nothing name leaves the
    ' attribute list empty, and no list event is raised.
    Dim atts = If(propertyName Is Nothing, Nothing, Me.GetType().GetProperties().FirstOrDefault(Function(p) p.Name = propertyName)?.GetCustomAttributes(False))
    If atts Is Nothing Then atts = {}

    Dim lca As ListContentAttribute = Nothing

    For Each a In atts
      lca = TryCast(a, ListContentAttribute)
      If lca IsNot Nothing Then
        ' Each ListContentAttribute on the property raises its own event, so a property with two
        ' attributes notifies two lists.
        RaiseEvent ListContentChanged(Me, lca?.ListIdentifier)
      End If
    Next
  End Sub
  Protected Sub OnListContentChanged(listIdentifier As String)
    RaiseEvent ListContentChanged(Me, listIdentifier)
  End Sub

  Protected Sub OnFocusItemChanged(listIdentifier As String, item As Object)
    RaiseEvent FocusItemChanged(Me, listIdentifier, item)
  End Sub


#End Region

#Region "Viewmodel handling"

#Region "Setup the subviewmodel handling"

  Protected Overridable Sub SetMySubViewModels()
    ' Builds the cache only once; call CleanMySubViewModels first so that the next call picks up
    ' sub view models that were replaced.
    If _mySubViewModels IsNot Nothing Then Exit Sub
    _mySubViewModels = GetAllMySubViewModels()
  End Sub

  Protected Overridable Sub CleanMySubViewModels()
    _mySubViewModels = Nothing
  End Sub

  Protected Overridable Sub EnableHandleSubViewmodels()
    'do nothing
  End Sub

  Protected Overridable Sub DisableHandleSubViewmodels()
    'do nothing
  End Sub

  Dim _mySubViewModels As IEnumerable(Of ViewModelBase)
  Dim _handleSubViewModels As Boolean

#End Region

#Region "Handle changes from subviewmodels"

  Private Sub HandleSubViewmodelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    If TypeOf sender Is ViewModelBase Then
      Select Case e.PropertyName
        Case NameOf(IsBusy)
          ' A parent that is already busy stays busy here; otherwise it takes True when any cached
          ' sub is busy. Without a cached list the result is Nothing, which sets IsBusy to False.
          IsBusy = If(Not IsBusy, _mySubViewModels?.Select(Function(s) s.IsBusy)?.Contains(True), True)
        Case NameOf(HasChanges)
          ' Changes of a sub only ever switch HasChanges on here; once True it stays set until the
          ' parent clears it.
          HasChanges = If(Not HasChanges, _mySubViewModels?.Select(Function(s) s.HasChanges)?.Contains(True), True)
        Case NameOf(BusyOperations)
          ' With subs at 1 and 0 operations, the sum is 1 and the parent is busy. With no cached
          ' list and no own operations, the comparison yields Nothing, which sets IsBusy to False.
          IsBusy = _busyOperations > 0 OrElse _mySubViewModels?.Select(Function(s) s.BusyOperations)?.Sum() > 0
      End Select
      ' Runs after the parent's own state has been updated, so overrides see the combined values.
      OnSubViewmodelProprtyChanged(sender, e.PropertyName)
    End If
  End Sub
  Public Overridable Sub OnSubViewmodelProprtyChanged(viewmodel As Object, propertyname As String)
    'do nothing
  End Sub

#End Region

#Region "Get subViewModels"

  Private Sub CleanUpMySubViewModels()
    ' GetAllMySubViewModels already reaches every depth, and each sub's CleanupPropertyChanged
    ' walks its own subs again, so deeper view models are cleaned more than once.
    For Each vm In GetAllMySubViewModels()
      vm?.CleanupPropertyChanged()
    Next
  End Sub

  Public Function GetAllMySubViewModels() As IEnumerable(Of ViewModelBase)
    Return GetSubViewModels(Me, True)
  End Function

  Public Function GetMeAndSubViewModels() As IEnumerable(Of ViewModelBase)
    ' Union removes duplicates, so a view model reachable through two properties, or through the
    ' root itself, appears only once; GetAllMySubViewModels keeps such duplicates.
    Return GetAllMySubViewModels.Union({Me})
  End Function

  Protected Function GetSubViewModels(base As Object, Optional getSub As Boolean = True) As IEnumerable(Of ViewModelBase)
    Return GetSubViewModels(Of ViewModelBase)(base, getSub)
  End Function

  Protected Function GetSubViewModels(Of ViewmodelType)(base As Object, Optional getSub As Boolean = True) As IEnumerable(Of ViewmodelType)
    Try
      If base Is Nothing Then Return {}

      Dim props() As PropertyInfo = base.GetType.GetProperties()
      ' IsSubclassOf needs a strictly derived type, so a property declared exactly as
      ' ViewmodelType is skipped even when it holds a derived instance.
      Dim subProps = props.Where(Function(s) s.PropertyType IsNot Nothing AndAlso s.PropertyType.IsSubclassOf(GetType(ViewmodelType)))
      Dim lst As New List(Of ViewmodelType)
      If subProps Is Nothing OrElse subProps.Count = 0 Then Return {}
      For Each prop In subProps
        If prop IsNot Nothing Then
          Dim vm As ViewModelBase = prop.GetValue(base)
          Dim vmt As ViewmodelType = prop.GetValue(base)
          If vm IsNot Nothing Then
            lst.Add(vmt)
            ' Depth first: each sub view model comes just before its own nested ones.
            If getSub Then lst.AddRange(vm.GetSubViewModels(Of ViewmodelType)(vm, True))
          End If
        End If
      Next
      Return lst
    Catch ex As Exception
      Throw ex
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Cleanup all registrations for viewmodels
  ''' </summary>
  Public Overridable Sub CleanupPropertyChanged()
    CleanUpMySubViewModels()
    ' Removes every PropertyChanged handler of this instance; the report, busy and list events
    ' keep their handlers.
    PropertyChangedEvent = Nothing
  End Sub


#End Region


#Region "Access to services"
  ''' <summary>
  ''' May stay Nothing; each use below goes through null-conditional access, so calls then do
  ''' nothing and lookups return Nothing.
  ''' </summary>
  Protected ServicesFactory As Services.IServicesFactory

  Protected Sub SetServices(Optional services As Services.IServicesFactory = Nothing)
    ServicesFactory = services
  End Sub

  Private ReadOnly Property HasExceptionHandler As Boolean
    Get
      ' Asks the factory for the handler; HandleException asks again when it makes the call.
      Return ServicesFactory?.GetExceptionHandler() IsNot Nothing
    End Get
  End Property

  Private ReadOnly Property HasLocalizationService As Boolean
    Get
      Return ServicesFactory?.GetLocalizationService IsNot Nothing
    End Get
  End Property

  Protected ReadOnly Property NotAssignedText As String
    Get
      ' Falls back to "-/-" when the factory, the localization service or its text is missing.
      Return If(ServicesFactory?.GetLocalizationService?.NotAssigned, "-/-")
    End Get
  End Property

  Protected Sub HandleException(ex As Exception, Optional getMessage As Func(Of Services.IViewModelStringsService, String) = Nothing)
    ' Without an exception handler the exception goes nowhere: nothing is logged and nothing is
    ' thrown again.
    If HasExceptionHandler Then
      ' Without a localization service or a message selector, the exception goes with an empty title.
      ServicesFactory?.GetExceptionHandler()?.HandleException(If(HasLocalizationService AndAlso getMessage IsNot Nothing, getMessage(ServicesFactory.GetLocalizationService), String.Empty), ex)

    End If
  End Sub

#Region "Loadning Notification Services"

  Private ReadOnly Property HasLoadingNotificationService As Boolean
    Get
      Return ServicesFactory?.GetLoadingNotificationService IsNot Nothing
    End Get
  End Property

  Protected Sub LNS_StartLoading(Optional getMessage As Func(Of Services.IViewModelStringsService, String) = Nothing)
    If HasLoadingNotificationService Then
      ' The message selector runs only when both a localization service and a selector exist;
      ' otherwise the service receives Nothing as its message.
      Dim msg = If(HasLocalizationService AndAlso getMessage IsNot Nothing, getMessage?.Invoke(ServicesFactory?.GetLocalizationService), Nothing)
      ' Passes Me as the source of the loading notice, and LNS_EndLoading passes the same
      ' instance.
      ServicesFactory?.GetLoadingNotificationService()?.StartLoading(Me, msg)
    End If
  End Sub

  Protected Sub LNS_ReportProgress(Optional getMessage As Func(Of Services.IViewModelStringsService, String) = Nothing)
    If HasLoadingNotificationService Then
      Dim msg = If(HasLocalizationService AndAlso getMessage IsNot Nothing, getMessage?.Invoke(ServicesFactory?.GetLocalizationService), Nothing)
      ServicesFactory?.GetLoadingNotificationService()?.ReportProgress(Me, msg)
    End If
  End Sub

  Protected Sub LNS_EndLoading()
    If HasLoadingNotificationService Then
      ServicesFactory?.GetLoadingNotificationService()?.EndLoading(Me)
    End If
  End Sub



#End Region


#End Region

#Region "Access to Environment-Data"


  Protected Function GetUserEmploymentId() As Guid?
    Return ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentId()
  End Function

  Protected Function GetUserEmploymentId(ByRef employmentId As Guid) As Boolean
    Dim id = GetUserEmploymentId()
    ' No factory, no environment provider or no id all give False with employmentId set to
    ' Guid.Empty.
    If Not id.HasValue Then
      employmentId = Guid.Empty
      Return False
    Else
      employmentId = id
      Return True
    End If
  End Function

  Protected Function GetUserEmploymentData() As Models.Employees.Employment
    Return ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentData()
  End Function

#End Region


#Region "Handle SelectableObject for NLog (so clicking a menu opens the viewmodel in the nlog)"

  ''' <summary>
  ''' An attribute with no members; it only marks what it is applied to.
  ''' </summary>
  Public Class SelectableObject
    Inherits Attribute
  End Class

#Region "Tells which viewmodel was clicked"

#End Region

  Private Sub InitializeSelectableObjectNotification()
  End Sub

#End Region

  ''' <summary>
  ''' Loads what a view model needs before its first data (pick lists, options); the owners await it
  ''' once when they set up the view model. A view model with such data overrides it.
  ''' </summary>
  Public Overridable Function LoadMetadataAsync() As Task
    ' The base has nothing to load, so awaiting it completes at once.
    Return Task.CompletedTask
  End Function

End Class
