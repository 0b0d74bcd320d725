' Lets a user view and edit one customer's participations: it loads them on a background task,
' exposes the selected item's fields as flat properties, and records adds, deletes and note edits
' in the unit of work until saved. LoadParticipationsAsync stores the customer id and replaces
' Participations, which also selects the first entry. CreateNewParticipation stamps new items with
' that stored id, so it should follow a load. HasUnsavedChanges is set by every edit and reset
' only after a successful SaveChangesAsync, and resetting it also clears the repository's change
' tracking.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement.DataAccess
Imports ViewModels.Services

Namespace CustomerManagement
Partial Public Class CustomerParticipationsViewModel
    Inherits ViewModelBase

    Private _repository As ICustomerUnitOfWork
    ''' <summary>
    ''' May be Nothing; every use goes through ?. so errors are then silently dropped.
    ''' </summary>
    Private _exceptionHandler As IExceptionHandler

    Private _customerUID As Guid
    Public ReadOnly Property CustomerUID As Guid
        Get
            Return _customerUID
        End Get
    End Property

    Private _participations As New ObservableCollection(Of CustomerParticipation)
    Public Property Participations As ObservableCollection(Of CustomerParticipation)
        Get
            Return _participations
        End Get
        Private Set(value As ObservableCollection(Of CustomerParticipation))
            If Not Object.Equals(_participations, value) Then
                _participations = value
                OnPropertyChanged()

                ' Any replacement moves the selection to the first item, or to Nothing for an
                ' empty list or a Nothing value.
                SelectedParticipation = value?.FirstOrDefault
            End If
        End Set
    End Property

    Public Sub New(repository As ICustomerUnitOfWork, exceptionHandler As IExceptionHandler, selectActionCommand As ISelectCustomerActionCommand)
        ' Only the repository is required; the handler and the action command may be Nothing.
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

        Me._repository = repository
        Me._exceptionHandler = exceptionHandler
        Me._selectActionCommand = selectActionCommand
    End Sub

    #Region "Selection"
    Private _selectedParticipation As CustomerParticipation
    Public Property SelectedParticipation As CustomerParticipation
        Get
            Return _selectedParticipation
        End Get
        Set(value As CustomerParticipation)
            If Not Object.Equals(_selectedParticipation, value) Then
                _selectedParticipation = value

                OnPropertyChanged()
                ' The derived properties read _selectedParticipation directly, so they must be
                ' re-raised whenever the selection changes.
                OnPropertyChanged(NameOf(ParticipationActionDay))
                OnPropertyChanged(NameOf(ParticipationActionName))
                OnPropertyChanged(NameOf(ParticipationNote))
                OnPropertyChanged(NameOf(IsParticipationSelected))
            End If
        End Set
    End Property

    Public ReadOnly Property ParticipationActionDay As Date?
        Get
            Return _selectedParticipation?.ActionDay
        End Get
    End Property

    Public ReadOnly Property ParticipationActionName As String
        Get
            Return _selectedParticipation?.ActionName
        End Get
    End Property

    Public Property ParticipationNote As String
        Get
            Return _selectedParticipation?.Note
        End Get
        Set(value As String)
            ' Edits without a selection are ignored, and setting the same text again does not mark
            ' anything as changed.
            If Not _selectedParticipation Is Nothing Then
                If Not String.Equals(_selectedParticipation.Note, value) Then
                    _selectedParticipation.Note = value
                    ' Called without an argument, so CallerMemberName passes "ParticipationNote"
                    ' as the property to raise.
                    OnParticipationChanged()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property IsParticipationSelected As Boolean
        Get
            Return Not (_selectedParticipation Is Nothing)
        End Get
    End Property
    #End Region

    Private Sub OnParticipationChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        ' Acts on the current selection, so it must only run while a participation is selected.
        _repository.Participations.MarkAsChanged(_selectedParticipation)

        Me.HasUnsavedChanges = True
        OnPropertyChanged(propertyName)
    End Sub

    Public Sub CreateNewParticipation()
        ' If the command is missing or returns Nothing, no participation is created.
        Dim selectedAction = _selectActionCommand?.GetAction

        If Not selectedAction Is Nothing Then
            Dim newParticipation As New CustomerParticipation With {
                .ActionDay = selectedAction.Day,
                .ActionName = selectedAction.Name,
                .ActionUID = selectedAction.ActionUID,
                .CustomerUID = Me._customerUID,
                .ParticipationUID = Guid.NewGuid
            }

            _repository.Participations.Add(newParticipation)
            ' Appended at the end, not sorted by day and name as a load would be.
            _participations.Add(newParticipation)

            HasUnsavedChanges = True

            SelectedParticipation = newParticipation
        End If
    End Sub

    Public Sub DeleteSelectedParticipation()
        If Not _selectedParticipation Is Nothing Then
            _repository.Participations.Delete(_selectedParticipation)
            _participations.Remove(_selectedParticipation)

            HasUnsavedChanges = True
            ' The selection is cleared rather than moved to a neighbouring item.
            SelectedParticipation = Nothing
        End If
    End Sub

    Private Function GetParticipations(customerUID As Guid) As ObservableCollection(Of CustomerParticipation)
        ' Sorted by day, then by name; for example, two actions on the same day appear
        ' alphabetically.
        Dim customerParticipations = _repository.Participations.GetParticipations({customerUID}) _
                                        .OrderBy(Function(x) x.ActionDay) _
                                        .ThenBy(Function(x) x.ActionName)

        Return New ObservableCollection(Of CustomerParticipation)(customerParticipations)
    End Function

    Public Async Function LoadParticipationsAsync(customerUID As Guid) As Task
        ' Repeating a call for the same customer keeps the current list and its unsaved edits.
        ' Because the id is stored before the try block, a failed load is not retried by a second
        ' call with that id.
        If Me._customerUID = customerUID Then Return

        Me._customerUID = customerUID

        Try
            Me.IsBusy = True

            ' The query runs on a background task; the property setter then raises change
            ' notifications and resets the selection.
            Me.Participations = Await Task.Factory.StartNew(Function() GetParticipations(customerUID))
        Catch ex As Exception
            Me._exceptionHandler?.HandleException("Fehler beim Laden der Teilnahmen", ex, NameOf(LoadParticipationsAsync))
            ' On failure, the empty list also clears the selection.
            Me.Participations = New ObservableCollection(Of CustomerParticipation)
        Finally
            Me.IsBusy = False
        End Try
    End Function

    Private _hasUnsavedChanges As Boolean
    Public Property HasUnsavedChanges As Boolean
        Get
            Return _hasUnsavedChanges
        End Get
        Private Set(value As Boolean)
            If _hasUnsavedChanges <> value Then
                _hasUnsavedChanges = value

                ' Only a reset to False touches the repository, discarding its change list;
                ' setting True leaves it unchanged.
                If Not value Then _repository.Participations.ClearChanges()

                OnPropertyChanged()
            End If
        End Set
    End Property

    Public Async Function SaveChangesAsync() As Task
        Try
            Me.IsBusy = True
            Await Task.Factory.StartNew(Sub() _repository.SaveChanges())

            ' Reached only if SaveChanges does not throw, so a failed save leaves the changes
            ' pending.
            Me.HasUnsavedChanges = False
        Catch ex As Exception
            Me._exceptionHandler?.HandleException("Fehler beim Speichern der Teilnahmen", ex, NameOf(SaveChangesAsync))
        Finally
            Me.IsBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Assigned in the constructor and possibly Nothing; CreateNewParticipation reads it with ?.
    ''' </summary>
    Private _selectActionCommand As ISelectCustomerActionCommand
End Class
End Namespace
