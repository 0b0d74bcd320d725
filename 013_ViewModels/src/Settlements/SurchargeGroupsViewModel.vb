' Edits a list of surcharge groups. It loads the groups from the unit of work on a background task
' and shows the selected group's name, selection and usable-model count as flat bindable
' properties. Edits, additions and deletions are registered with the unit of work, and each one
' sets HasChanges. Changing SelectedGroup raises notifications for every property derived from it,
' so all bindings refresh together. Only the repository is required; exception handling,
' localization and enum names are optional.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Settlements
Imports ViewModels.Services

Namespace Settlements
    Public Class SurchargeGroupsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Additions, deletions and edits of groups are all registered with its SurchargeGroups
        ''' set.
        ''' </summary>
        Private _repository As ISettlementsUnitOfWork

        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService

        Private _selections As IList(Of NameValuePair(Of ZuschlagsgruppenAuswahl))

        Private _groups As New ObservableCollection(Of SurchargeGroup)

        Private _selectedGroup As SurchargeGroup

        Public Sub New(repository As ISettlementsUnitOfWork,
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing,
                       Optional enumNamesLocalizer As IEnumNamesService = Nothing)

            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService

            ' Builds the choice list from the localized enum names and their integer values.
            ' Without a localizer, the name function yields Nothing.
            _selections = NameValuePair(Of ZuschlagsgruppenAuswahl).CreateList(Function(x) enumNamesLocalizer?.GetName(x), Function(x) CInt(x.Value))
        End Sub


        Public ReadOnly Property Selections As IList(Of NameValuePair(Of ZuschlagsgruppenAuswahl))
            Get
                Return _selections
            End Get
        End Property

        Public Property Groups As ObservableCollection(Of SurchargeGroup)
            Get
                Return _groups
            End Get
            Set(value As ObservableCollection(Of SurchargeGroup))
                If Not Object.Equals(_groups, value) Then
                    ' If Nothing is assigned, an empty collection is stored instead, so Groups
                    ' never returns Nothing.
                    _groups = If(value, New ObservableCollection(Of SurchargeGroup))
                    OnPropertyChanged(NameOf(Groups))
                End If
            End Set
        End Property


        Public Property SelectedGroup As SurchargeGroup
            Get
                Return _selectedGroup
            End Get
            Set(value As SurchargeGroup)
                ' The name, selection, count and flags all read through _selectedGroup, so each of
                ' them is notified here.
                If Not Object.Equals(_selectedGroup, value) Then
                    _selectedGroup = value
                    OnPropertyChanged(NameOf(SelectedGroup))
                    OnPropertyChanged(NameOf(GroupName))
                    OnPropertyChanged(NameOf(GroupSelection))
                    OnPropertyChanged(NameOf(GroupUsableModels))
                    OnPropertyChanged(NameOf(IsGroupSelected))
                    OnPropertyChanged(NameOf(CanDeleteGroup))
                    OnPropertyChanged(NameOf(GroupNeedsUsableModelsCount))
                End If
            End Set
        End Property

        Public Property GroupName As String
            Get
                Return _selectedGroup?.Name
            End Get
            Set(value As String)
                ' The value is cut to 255 characters before the comparison, so the stored name and
                ' the equality check both use the shortened text.
                value = GetCuttedString(value, 255)
                If _selectedGroup IsNot Nothing AndAlso Not String.Equals(_selectedGroup.Name, value) Then
                    _selectedGroup.Name = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public Property GroupSelection As ZuschlagsgruppenAuswahl
            Get
                ' Falls back to KeinAuswahl when no group is selected, which also makes
                ' GroupNeedsUsableModelsCount false.
                Return If(_selectedGroup?.Selection, ZuschlagsgruppenAuswahl.KeinAuswahl)
            End Get
            Set(value As ZuschlagsgruppenAuswahl)
                If _selectedGroup IsNot Nothing AndAlso _selectedGroup.Selection <> value Then
                    _selectedGroup.Selection = value
                    OnGroupChanged()
                    ' This is notified separately because GroupNeedsUsableModelsCount is derived
                    ' from Selection and OnGroupChanged only raises the caller's name.
                    OnPropertyChanged(NameOf(GroupNeedsUsableModelsCount))
                End If
            End Set
        End Property

        Public Property GroupUsableModels As Integer
            Get
                Return If(_selectedGroup?.UsableModels, 0)
            End Get
            Set(value As Integer)
                If _selectedGroup IsNot Nothing AndAlso _selectedGroup.UsableModels <> value Then
                    _selectedGroup.UsableModels = value
                    OnGroupChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property GroupNeedsUsableModelsCount As Boolean
            Get
                ' Any value other than KeinAuswahl, for example after the user picks a selection,
                ' means a usable-model count is expected.
                Return GroupSelection <> ZuschlagsgruppenAuswahl.KeinAuswahl
            End Get
        End Property

        Public ReadOnly Property IsGroupSelected As Boolean
            Get
                Return _selectedGroup IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Through CallerMemberName, a setter such as GroupName passes its own name, so that
        ''' property's change is raised after the group is marked changed and HasChanges is set.
        ''' </summary>
        Private Sub OnGroupChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            _repository.SurchargeGroups.MarkAsChanged(_selectedGroup)
            HasChanges = True
            OnPropertyChanged(propertyName)
        End Sub

        Public ReadOnly Property CanDeleteGroup As Boolean
            Get
                Return _selectedGroup IsNot Nothing
            End Get
        End Property

        Public Sub CreateNewGroup()
            Dim newGroup = New SurchargeGroup With {
                .Id = Guid.NewGuid,
                .Name = "Neue Gruppe",
                .Selection = ZuschlagsgruppenAuswahl.KeinAuswahl,
                .UsableModels = 0
                }
            ' The group is added to the unit of work and also appended to the end of the bound
            ' collection. It is not placed in name order until the next load.
            _repository.SurchargeGroups.Add(newGroup)
            _groups.Add(newGroup)
            HasChanges = True

            SelectedGroup = newGroup
        End Sub

        Public Sub DeleteSelectedGroup()
            If Not CanDeleteGroup Then Exit Sub

            ' The group is captured before removal. Removing it from the bound collection may let
            ' a list control change SelectedGroup on its own.
            Dim groupToDelete = _selectedGroup

            ' Löschen am Server wird vorgemerkt
            _repository.SurchargeGroups.Delete(_selectedGroup)

            ' Löschen in der ObservableCollection
            _groups.Remove(_selectedGroup)

            ' The selection is reset only if it still points at the deleted group. It moves to the
            ' first remaining group, or to Nothing when the list is empty.
            If groupToDelete Is _selectedGroup Then
                ' Auswahl setzen
                SelectedGroup = _groups.FirstOrDefault
            End If

            HasChanges = True
        End Sub

        Private Function GetGroups() As ObservableCollection(Of SurchargeGroup)
            Dim list = _repository.SurchargeGroups.GetCurrentGroups

            ' Returns a new collection sorted by name in ascending order. The bound Groups
            ' collection is replaced rather than refilled.
            Return New ObservableCollection(Of SurchargeGroup)(
                From x In list
                Order By x.Name)
        End Function


        Public Async Function LoadGroupsAsync() As Task
            Try
                ' The counter is decremented in Finally, so overlapping or failing loads leave it
                ' balanced.
                BusyOperations += 1

                ' GetGroups runs on the thread pool, and the result is assigned after the await.
                ' SelectedGroup is not changed by a reload.
                Groups = Await Task.Run(Function() GetGroups())

            Catch ex As Exception
                ' When no handler was supplied, the error is not reported, and Groups keeps its
                ' previous contents.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadGroupsAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class

End Namespace
