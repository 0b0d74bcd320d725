' Loads the user's default business, department and project IDs, the setting names, the status
' values and the notification levels, and fills the filter lists from one read-only database
' context. Each loader fetches its data on a pool thread, stores it in private fields after the
' await and raises change notifications for bound properties. The settings loaders pass failures
' to the exception handler and reset IsBusy in Finally. InitializeFilterAsync has no handler, so
' its exceptions reach the caller.
Imports CongaSupportModels
Imports Lorvator.DataModels.HumanResources
Imports Lorvator.DataModels.SupportTool
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Support
Imports ViewModels.Support.DataEntryViewModels

Namespace Support
Partial Public Class SupportManagerViewModel
    Inherits ViewModelBase

#Region "Initializer"

    ''' <summary>
    ''' Each await finishes before the next loader starts, so the loaders never overlap, and IsBusy
    ''' goes true and false once per step rather than once for the whole sequence.
    ''' </summary>
    Public Async Function InitializeSettingsAsync() As Task
        Await LoadUserBaseSettingsAsync()

        Await LoadSettingsDataAsync()
        Await LoadStatesAsync()

        LoadNotificationLevels()
    End Function
    Private Async Function LoadUserBaseSettingsAsync() As Task
        Try
            Me.IsBusy = True

            ' DefaultNewEntryUIDs is read on a pool thread. The await resumes on the captured
            ' context, so the fields below are set there.
            Dim baseSettings As Tuple(Of Guid, Guid, Guid) = Await Task.Factory.StartNew(Of Tuple(Of Guid, Guid, Guid))(Function() DefaultNewEntryUIDs)

            _newEntryBusinessUID = baseSettings.Item1
            _newEntryDepartmentUID = baseSettings.Item2
            _newEntryProjectUID = baseSettings.Item3

        Catch ex As Exception
            _exceptionHandler.HandleException("Fehler beim Initialisieren der Standardeinstellungen für den Benutzer", ex, NameOf(LoadUserBaseSettingsAsync))
        Finally
            Me.IsBusy = False
        End Try
    End Function

    Public Async Function LoadSettingsDataAsync() As Task
        Try
            Me.IsBusy = True

            ' GetSettingsData runs on a pool thread, and its tuple holds business name, department
            ' name, project name and the project RTF template, in that order.
            Dim settingsData As Tuple(Of String, String, String, String) = Await Task.Factory.StartNew(Of Tuple(Of String, String, String, String))(AddressOf GetSettingsData)

            _newEntryBusinessName = settingsData.Item1
            _newEntryDepartmentName = settingsData.Item2
            _newEntryProjectName = settingsData.Item3
            _newEntryProjectRtfTemplate = settingsData.Item4

            OnPropertyChanged(NameOf(NewEntryRegionSettingName))
            OnPropertyChanged(NameOf(NewEntryProjectName))
        Catch ex As Exception
            _exceptionHandler.HandleException("Fehler beim Laden der Einstellungs-Daten", ex, NameOf(LoadSettingsDataAsync))
        Finally
            Me.IsBusy = False
        End Try
    End Function


    Private Async Function LoadStatesAsync() As Task
        Try
            Me.IsBusy = True

            ' The list is replaced whole, so the notification makes bindings read the new list.
            _states = Await Task.Factory.StartNew(Of List(Of FilterData(Of Guid)))(AddressOf GetStates)

            OnPropertyChanged(NameOf(States))
        Catch ex As Exception
            _exceptionHandler.HandleException("Fehler beim laden der Statuswerte", ex, NameOf(LoadStatesAsync))
        Finally
            Me.IsBusy = False
        End Try
    End Function


    Public Async Function InitializeFilterAsync() As Task
        ' The connection is opened once here, so every filter loader uses the same open connection
        ' until the Using block disposes the context.
        Using ctx = _contextFactory.Invoke()
            ctx.SetAsReadOnly()
            ctx.Database.Connection.Open()

            Await LoadFilterBusinesses(ctx)
            Await LoadFilterDepartments(ctx)
            Await LoadFilterProjects(ctx)

            ' LoadTaskKinds takes no context and runs synchronously between the awaited loaders.
            LoadTaskKinds()

            Await LoadFilterEmployments(ctx)
        End Using
    End Function

#End Region

End Class
End Namespace
