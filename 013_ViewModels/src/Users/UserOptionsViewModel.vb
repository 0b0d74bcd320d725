' Presents one user's options for editing: it loads them from a settings row that stores them as
' JSON, tracks edits, and writes them back. LoadOptionsAsync runs GetData and GetOptions on a
' background task and creates a fresh UserOptions when no row exists. The property setters record
' the edited object in _changedOptions, while freshly created objects sit in _newOptions.
' SaveChangesAsync updates existing rows and inserts new ones in one context, and clearing
' HasUnsavedChanges then empties both lists. SetDefaultMemoProject depends on the employment UID
' captured by an earlier load.
Imports System.Runtime.CompilerServices
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.TaskManagement
Imports Models.Users
Imports Newtonsoft.Json
Imports ViewModels.Services
Imports ViewModels.TaskManagement

Namespace Users

Partial Public Class UserOptionsViewModel : Inherits ViewModelBase

#Region "Constructor and fields"

    ''' <summary>
    ''' Only contextFactory is required; the exception handler, names service and project command
    ''' are tested for Nothing where they are used.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities),
                   exceptionHandler As IExceptionHandler,
                   notificationService As IUserNotificationService(Of Operations),
                   enumNamesService As IEnumNamesService,
                   selectProjectCommand As ISelectProjectCommand)

        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
        _exceptionHandler = exceptionHandler
        _userNotificationService = notificationService
        _enumNamesService = enumNamesService
        _selectProjectCommand = selectProjectCommand

        ' Builds the plan status choices with display names from the names service; if that
        ' service is Nothing, the name function yields Nothing for every entry.
        _planStates = NameValuePair(Of PlanStatus).CreateList(Function(x) enumNamesService?.GetName(x),
                                                               Function(x) CInt(x.Value))

    End Sub

    Private _contextFactory As Func(Of Entities)
    Private _exceptionHandler As IExceptionHandler
    Private _userNotificationService As IUserNotificationService(Of Operations)
    Private _enumNamesService As IEnumNamesService
    ''' <summary>
    ''' The empty list keeps the field non-Nothing, but the constructor always replaces it.
    ''' </summary>
    Private _planStates As IEnumerable(Of NameValuePair(Of PlanStatus)) = New List(Of NameValuePair(Of PlanStatus))

    Public Enum Operations
        Saving
    End Enum

#End Region

#Region "Properties"

    Public Property PlanStates As IEnumerable(Of NameValuePair(Of PlanStatus))

        Get
            Return _planStates
        End Get

        Set(value As IEnumerable(Of NameValuePair(Of PlanStatus)))
            If Object.Equals(_planStates, value) Then Return
            _planStates = value
            OnPropertyChanged()
        End Set

    End Property

    Private _userOptions As UserOptions

    Public Property UserOptions As UserOptions

        Get
            Return _userOptions
        End Get

        Set(value As UserOptions)
            If Object.Equals(_userOptions, value) Then Return
            _userOptions = value
            OnPropertyChanged()
            ' DefaultMemoProject and DefaultPlanState read through _userOptions, so replacing the
            ' object must also refresh bindings to them.
            OnPropertyChanged(NameOf(DefaultMemoProject))
            OnPropertyChanged(NameOf(DefaultPlanState))
        End Set

    End Property

    Public Property DefaultMemoProject As Guid?

        Get
            Return _userOptions?.DefaultMemoProject
        End Get

        Set(value As Guid?)
            ' Edits are ignored until options are loaded, because there is no object to write
            ' into.
            If _userOptions Is Nothing OrElse Not Me.IsDifferent(_userOptions.DefaultMemoProject, value) Then Return
            _userOptions.DefaultMemoProject = value
            OnOptionsChanged()
        End Set

    End Property

    Public Property DefaultPlanState As PlanStatus

        Get
            ' Wrapping UserOptions in a one-element array lets SingleOrDefault return the enum's
            ' zero value when no options are loaded, instead of throwing.
            Return (From uo In {UserOptions}
                    Where uo IsNot Nothing
                    Select planState = uo.DefaultPlanState).SingleOrDefault
        End Get

        Set(value As PlanStatus)
            If (_userOptions Is Nothing) OrElse (_userOptions.DefaultPlanState = value) Then Return
            _userOptions.DefaultPlanState = value
            OnOptionsChanged()
        End Set

    End Property

    ''' <summary>
    ''' CallerMemberName supplies the calling setter's name, e.g. "DefaultPlanState", so the
    ''' matching property change is raised. Newly created options also land in _changedOptions;
    ''' SaveChangedOptions finds no row for them and skips them, while SaveNewOptions inserts them
    ''' with the current values.
    ''' </summary>
    Private Sub OnOptionsChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        If Not _changedOptions.Contains(_userOptions) Then
            _changedOptions.Add(_userOptions)
        End If
        Me.HasUnsavedChanges = True
        OnPropertyChanged(propertyName)
    End Sub

    Private _defaultMemoProjectName As String

    Public Property DefaultMemoProjectName As String

        Get
            Return _defaultMemoProjectName
        End Get

        Set(value As String)
            If String.Equals(_defaultMemoProjectName, value) Then Return
            _defaultMemoProjectName = value
            OnPropertyChanged()
        End Set

    End Property

#End Region

#Region "DefaultMemoProject"

    Private _selectProjectCommand As ISelectProjectCommand
    Private _userEmploymentUID As Guid

    ''' <summary>
    ''' Returns before any load, since _userOptions is still Nothing then; the name is set
    ''' separately because only the project UID is stored in the options.
    ''' </summary>
    Public Sub SetDefaultMemoProject()
        If _selectProjectCommand Is Nothing OrElse _userOptions Is Nothing Then Return
        Dim selectedProject As TaskFolder = _selectProjectCommand.SelectProject(_userEmploymentUID)
        If selectedProject Is Nothing Then Return
        DefaultMemoProject = selectedProject.ProjectUID
        DefaultMemoProjectName = selectedProject.Name
    End Sub

#End Region

#Region "Loading"

    Private Class LoadResult
        Public DefaultMemoProjectName As String
        Public EmploymentUID As Guid
        Public Options As UserOptions
    End Class

    Private Function GetData(userId As Guid) As LoadResult

        ' Read-only context; opening the connection explicitly keeps one connection for the user
        ' lookup, the settings query and the project lookup.
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()
            context.Database.Connection.Open()
            Dim user = context.FST_BenutzerSet.Find(userId)
            Dim options = GetOptions(context, userId)
            Dim memoProjectName = If(options Is Nothing OrElse
                                     Not options.DefaultMemoProject.HasValue,
                                     Nothing,
                                     context.FST_ProjekteSet.Find(options.DefaultMemoProject.Value)?.Bezeichnung)
            ' A user without an employment falls back to Guid.Empty.
            Return New LoadResult With {.DefaultMemoProjectName = memoProjectName,
                                        .EmploymentUID = If(user.BeschäftigungUID, Guid.Empty),
                                        .Options = options}
        End Using

    End Function

    Private Function GetOptions(context As Entities, userId As Guid) As UserOptions
        ' Pending in-memory options take precedence over the database, so reloading a user with
        ' unsaved edits returns the edited object rather than the stored JSON.
        Dim options = _changedOptions.FirstOrDefault(Function(x) x.UserUID = userId)
        If options IsNot Nothing Then Return options
        options = _newOptions.FirstOrDefault(Function(x) x.UserUID = userId)
        If options IsNot Nothing Then Return options
        ' The row is identified by link type, user UID and Typ 2; SaveNewOptions writes the same
        ' three values, so they must stay in step.
        Dim settings = (From es In context.EinstellungenSet
                        Where (es.LinkTyp = EinstellungenLinkTypen.Benutzer) AndAlso
                              (es.LinkUID = userId) AndAlso
                              (es.Typ = 2)).FirstOrDefault
        Return If(settings Is Nothing,
                   Nothing,
                   JsonConvert.DeserializeObject(Of UserOptions)(settings.Wert))
    End Function

    Public Async Function LoadOptionsAsync(userId As Guid) As Task
        Try
            IsBusy = True
            ' GetData runs on a pool thread, and the properties below are assigned after the await
            ' resumes.
            Dim loadResult = Await Task.Factory.StartNew(Function() GetData(userId))
            _userEmploymentUID = loadResult.EmploymentUID
            Dim options = loadResult.Options
            ' With no stored row, a new object is created whose OptionUID becomes the row key on
            ' insert; marking unsaved lets a save persist it even without edits.
            If options Is Nothing Then
                options = New UserOptions With {.OptionUID = Guid.NewGuid, .UserUID = userId}
                _newOptions.Add(options)
                HasUnsavedChanges = True
            End If
            UserOptions = options
            DefaultMemoProjectName = loadResult.DefaultMemoProjectName
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Laden der Optionen",
                                               ex,
                                               NameOf(LoadOptionsAsync))
        Finally
            ' Clears the busy flag on both success and failure.
            IsBusy = False
        End Try

    End Function

#End Region

#Region "Dirty tracking: Assessing changes"

    Private _changedOptions As New List(Of UserOptions)
    Private _newOptions As New List(Of UserOptions)

#End Region

#Region "Dirty tracking: Managing changes"

    Private _hasUnsavedChanged As Boolean

    Public Property HasUnsavedChanges As Boolean

        Get
            Return _hasUnsavedChanged
        End Get

        Set(value As Boolean)
            If _hasUnsavedChanged = value Then Return
            _hasUnsavedChanged = value
            ' Clearing happens only when the flag is set to false, which SaveChangesAsync does
            ' after a successful save. The UserOptions object stays loaded, and a later edit
            ' re-adds it to _changedOptions, which then updates the row that now exists.
            If value = False Then
                _changedOptions.Clear()
                _newOptions.Clear()
            End If
            OnPropertyChanged()
        End Set

    End Property

#End Region

#Region "Saving"

    Private Sub SaveChangedOptions(context As Entities)
        ' The lazy sequence of UIDs is used by Contains so that the matching rows are fetched in a
        ' single query.
        Dim optionUids = _changedOptions.Select(Function(x) x.OptionUID)
        Dim settings = (From es In context.EinstellungenSet
                        Where optionUids.Contains(es.EinstellungUID)).ToList
        For Each uo In _changedOptions
            Dim setting = settings.FirstOrDefault(Function(x) (x.EinstellungUID = uo.OptionUID))
            ' Options with no existing row are skipped here; new ones are inserted by
            ' SaveNewOptions instead.
            If setting IsNot Nothing Then
                setting.Wert = JsonConvert.SerializeObject(uo)
            End If
        Next uo
    End Sub

    Private Sub SaveNewOptions(context As Entities)
        Dim settings As New List(Of Lorvator.DataModels.HumanResources.Einstellungen)
        For Each uo In _newOptions
            ' The row key is the OptionUID, which lets later saves of the same object find this
            ' row in SaveChangedOptions.
            settings.Add(New Lorvator.DataModels.HumanResources.Einstellungen With {
                    .EinstellungUID = uo.OptionUID,
                    .LinkTyp = EinstellungenLinkTypen.Benutzer,
                    .LinkUID = uo.UserUID,
                    .Typ = 2,
                    .Wert = JsonConvert.SerializeObject(uo)
                })
        Next uo
        context.EinstellungenSet.AddRange(settings)
    End Sub

    Public Async Function SaveChangesAsync() As Task
        Try
            IsBusy = True
            ' Updates and inserts go through one context and one SaveChanges call, so they are
            ' committed together. An options object that is both new and changed is not yet in the
            ' database, so the update query misses it and it is written only once.
            Await Task.Factory.StartNew(
                Sub()
                    Using context = _contextFactory.Invoke
                        context.Database.Connection.Open()
                        SaveChangedOptions(context)
                        SaveNewOptions(context)
                        context.SaveChanges()
                    End Using
                End Sub)
            ' This line is reached only when the save succeeds; after an exception both lists and
            ' the flag remain, so the save can be retried.
            HasUnsavedChanges = False
        Catch ex As Exception
            _exceptionHandler?.HandleException("Fehler beim Speichern der Optionen", ex, NameOf(SaveChangesAsync))
        Finally
            IsBusy = False
        End Try
    End Function

#End Region

End Class

End Namespace
