Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Common
Imports ViewModels.Services

Namespace Common
    Partial Public Class EditReminderViewModel
        Inherits ViewModelBase

        Private _repository As IRemindersRepository
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        Private _hasUnsavedChanges As Boolean
        Private _notifyLevels As ReadOnlyCollection(Of NameValuePair(Of NotificationLevel))
        Private _selectedReminder As Reminder
        Private _linkType As ErinnerungenLinkTypen?
        Private _linkUID As Guid?
        Private _employmentUID As Guid?

        Const CanNotCreateMessage As String =
            "New reminder could not be created. Make sure to call " &
            "'LoadReminderAsync' before using other methods."
        Public Sub New(repository As IRemindersRepository,
                       Optional enumNamesService As IEnumNamesService = Nothing,
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing)

            ' Check arguments
            If repository Is Nothing Then
                ' Only the repository is required. Without a names service, level names fall back
                ' to the enum's ToString.
                Throw New ArgumentNullException(NameOf(repository))
            End If

            ' Set properties
            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService

            ' Create collections
            _notifyLevels = New ReadOnlyCollection(Of NameValuePair(Of NotificationLevel))(
                NameValuePair(Of NotificationLevel).CreateList(
                    Function(x As NotificationLevel) If(enumNamesService?.GetName(x), x.ToString()),
                    Function(x As NameValuePair(Of NotificationLevel)) CInt(x.Value)))
        End Sub

        ''' <summary>
        ''' Gets whether there are unsaved changes in this view model and its repository.
        ''' </summary>
        ''' <remarks>
        ''' This view model relies on the repository to hold the changed data until it is saved.
        ''' When a change is made to properties of this view model, <see cref="IRemindersRepository.MarkAsChanged"/> is called
        ''' on the repository object to let it know what it has changed. This is done in the private <see cref="OnReminderChanged"/> method.
        ''' 
        ''' When a Reminder is added or deleted by calling <see cref="CreateNewReminder"/> or <see cref="DeleteSelectedReminder"/> respectively,
        ''' the repository is called to add or delete the Reminder and set <see cref="HasUnsavedChanges"/> to <c>True</c>.
        ''' </remarks>
        Public Property HasUnsavedChanges As Boolean
            Get
                Return _hasUnsavedChanges
            End Get
            Set
                If _hasUnsavedChanges = Value Then
                    Return
                End If

                _hasUnsavedChanges = Value
                OnPropertyChanged()
            End Set
        End Property

        Public ReadOnly Property NotifyLevels As ReadOnlyCollection(Of NameValuePair(Of NotificationLevel))
            Get
                Return _notifyLevels
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the reminder currently loaded into this view model.
        ''' </summary>
        ''' <remarks>
        ''' An instance of <see cref="EditReminderViewModel"/> is specific to one employment, one link type and one linked object.
        ''' If the reminder does not exist for the given linked object, <see cref="CreateNewReminder"/> can be called
        ''' to create a new instance on it in this view model with the specified arguments.
        ''' </remarks>
        Private Property SelectedReminder As Reminder
            Get
                Return _selectedReminder
            End Get
            Set
                If Equals(_selectedReminder, Value) Then
                    Return
                End If

                _selectedReminder = Value
                OnPropertyChanged()

                ' These properties read through _selectedReminder, so each must be re-raised
                ' whenever the reminder instance changes.
                OnPropertyChanged(NameOf(IsReminderSet))
                OnPropertyChanged(NameOf(RemindAt))
                OnPropertyChanged(NameOf(NotifyLevel))
                OnPropertyChanged(NameOf(CanDeleteReminder))
            End Set
        End Property

        Public Property IsReminderSet As Boolean
            Get
                Return _selectedReminder IsNot Nothing
            End Get
            Set
                ' Guards against creating a second reminder or deleting a missing one. If the
                ' action is not allowed, the value is ignored and the property keeps reporting the
                ' real state.
                If Value = IsReminderSet Then
                    Return
                End If

                If Value Then
                    If CanCreateReminder Then
                        CreateNewReminder()
                    End If
                Else
                    If CanDeleteReminder Then
                        DeleteSelectedReminder()
                    End If
                End If
            End Set
        End Property

        Public Property NotifyLevel As NotificationLevel
            Get
                Return If(_selectedReminder IsNot Nothing, _selectedReminder.NotifyLevel, Nothing)
            End Get
            Set
                ' With no reminder loaded, edits are dropped and nothing is marked as changed.
                If _selectedReminder Is Nothing OrElse
                    _selectedReminder.NotifyLevel = Value Then

                    Return
                End If

                _selectedReminder.NotifyLevel = Value
                OnReminderChanged()
            End Set
        End Property

        Public Property RemindAt As Date
            Get
                Return If(_selectedReminder?.RemindAt, Date.MinValue)
            End Get
            Set
                If _selectedReminder Is Nothing OrElse
                    _selectedReminder.RemindAt = Value Then

                    Return
                End If

                _selectedReminder.RemindAt = Value
                OnReminderChanged()
            End Set
        End Property

        Private Sub OnReminderChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            ' The repository is told which reminder changed before the unsaved flag is raised.
            _repository.MarkAsChanged(_selectedReminder)

            HasUnsavedChanges = True
            OnPropertyChanged(propertyName)
        End Sub

        Public ReadOnly Property CanCreateReminder As Boolean
            Get
                ' All three values are set only by LoadReminderAsync, so this stays False until it
                ' has been called.
                Return _linkType IsNot Nothing AndAlso _linkUID IsNot Nothing _
                    AndAlso _employmentUID IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanDeleteReminder As Boolean
            Get
                Return _selectedReminder IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The new reminder is due immediately: RemindAt and FirstRemindedAt both take the current
        ''' local time.
        ''' </summary>
        Public Sub CreateNewReminder()
            If Not CanCreateReminder Then
                Throw New InvalidOperationException(CanNotCreateMessage)
            End If

            ' Create Reminder
            Dim newReminder = New Reminder With {
                .EmploymentUID = _employmentUID.Value,
                .FirstRemindedAt = Date.Now,
                .LinkType = _linkType.Value,
                .LinkUID = _linkUID.Value,
                .RemindAt = Date.Now,
                .ReminderUID = Guid.NewGuid()
            }

            ' The reminder is added to the repository before it is selected, so listeners reacting
            ' to the selection find it already tracked.
            _repository.Add(newReminder)

            HasUnsavedChanges = True
            SelectedReminder = newReminder
        End Sub

        Public Sub DeleteSelectedReminder()
            ' Deleting when no reminder is loaded does nothing and does not flag unsaved changes.
            If _selectedReminder Is Nothing Then
                Return
            End If

            _repository.Delete(_selectedReminder)

            HasUnsavedChanges = True
            SelectedReminder = Nothing
        End Sub
        Public Async Function LoadReminderAsync(linkType As ErinnerungenLinkTypen,
                                                linkUID As Guid,
                                                employmentUID As Guid) As Task
            ' Set properties
            _linkType = linkType
            _linkUID = linkUID
            _employmentUID = employmentUID

            ' Get reminder
            Try
                ' The increment sits inside the Try so that the Finally always balances it,
                ' including when GetReminder throws.
                BusyOperations += 1
                ' GetReminder runs on a thread-pool thread; the Await resumes on the captured
                ' context, so SelectedReminder and its change notifications are raised there.
                SelectedReminder = Await Task.Factory.StartNew(
                    Function() _repository.GetReminder(linkType, linkUID, employmentUID))
            Catch ex As Exception
                ' Clears any reminder left over from an earlier load, so a failed load never shows
                ' a stale reminder.
                SelectedReminder = Nothing
                ' Both services are optional. Without an exception handler, a load error is
                ' swallowed and leaves only an empty reminder.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingReminder, ex, NameOf(LoadReminderAsync))
            Finally
                BusyOperations -= 1
                ' The link fields get no notifications of their own, so CanCreateReminder is
                ' raised here. It becomes True even when the load fails, because those fields are
                ' already set.
                OnPropertyChanged(NameOf(CanCreateReminder))
            End Try
        End Function
    End Class
End Namespace
