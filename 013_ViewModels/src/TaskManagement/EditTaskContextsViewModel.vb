' Backs an editor for task contexts. It loads the current contexts from the unit of work on a
' background thread and holds them in a bindable list, alongside a second list of name/UID pairs
' used to choose a parent. The selected context's fields are exposed as flat properties. Each
' field setter writes straight into the selected entity, marks it changed in the repository and
' sets HasChanges, so nothing reaches storage until SaveDataAsync runs SaveChanges. Creating or
' deleting a context updates the repository, both lists and the selection together.
Imports System.Threading.Tasks
Imports System.ComponentModel
Imports ViewModels.Common
Imports System.Runtime.CompilerServices
Imports Models.TaskManagement
Imports Models.Common
Imports ViewModels.Services
Imports System.Collections.Generic
Imports System.Linq

Namespace TaskManagement

Partial Public Class EditTaskContextsViewModel
Inherits ViewModelBase
    ''' <summary>
    ''' Unit of work that records adds, deletes and changes until SaveChanges; the only dependency
    ''' the constructor refuses to accept as Nothing.
    ''' </summary>
    Private _repository As ITaskUnitOfWork
    ''' <summary>
    ''' May be Nothing, as may the localization service; LoadDataAsync calls both through ?. so a
    ''' missing one simply skips the error report.
    ''' </summary>
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    Private _contexts As BindingList(Of Models.TaskManagement.TaskContext) = New BindingList(Of Models.TaskManagement.TaskContext)
    ''' <summary>
    ''' Choices for a parent: a Guid.Empty entry first, then one name/UID pair per context, kept in
    ''' step by CreateContext, DeleteContext and the ContextName setter.
    ''' </summary>
    Private _parentContexts As BindingList(Of NameValuePair(Of Guid)) = New BindingList(Of NameValuePair(Of Guid))
    Private _selectedContext As Models.TaskManagement.TaskContext
    ''' <summary>
    ''' Optional; SelectSymbol does nothing when it is Nothing.
    ''' </summary>
    Private _selectSymbolCommand As ISelectSymbolCommand

    Public Sub New(repository As ITaskUnitOfWork,
                        exceptionHandler As IExceptionHandler,
                        localizationService As IViewModelStringsService,
                        selectSymbolCommand As ISelectSymbolCommand
                        )
        If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
        _repository = repository
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _selectSymbolCommand = selectSymbolCommand
    End Sub

    Public Property Contexts() As BindingList(Of Models.TaskManagement.TaskContext)
        Get
            Return _contexts
        End Get
        Set(ByVal value As BindingList(Of Models.TaskManagement.TaskContext))
            If Not Equals(_contexts, value) Then
                _contexts = value
                OnPropertyChanged(NameOf(Contexts))
            End If
        End Set
    End Property

    Public Property ParentContexts() As BindingList(Of NameValuePair(Of Guid))
        Get
            Return _parentContexts
        End Get
        Private Set(value As BindingList(Of NameValuePair(Of Guid)))
            If Not Equals(_parentContexts, value) Then
                _parentContexts = value
                OnPropertyChanged(NameOf(ParentContexts))
            End If
        End Set
    End Property

    ''' <summary>
    ''' A new selection raises change notifications for the flattened field properties and
    ''' IsContextSelected, so bound editors reread everything from the new entity.
    ''' </summary>
    Public Property SelectedContext() As Models.TaskManagement.TaskContext
        Get
            Return _selectedContext
        End Get
        Set(ByVal value As Models.TaskManagement.TaskContext)
            If Not Equals(_selectedContext, value) Then
                _selectedContext = value
                OnPropertyChanged(NameOf(SelectedContext))
                OnPropertyChanged(NameOf(IsContextSelected))
                OnPropertyChanged(NameOf(ContextName))
                OnPropertyChanged(NameOf(ContextShortName))
                OnPropertyChanged(NameOf(ContextSortId))
                OnPropertyChanged(NameOf(ContextColor))
                OnPropertyChanged(NameOf(ContextNote))
                OnPropertyChanged(NameOf(ContextIcon))
                OnPropertyChanged(NameOf(ContextParent))
            End If
        End Set
    End Property

    Public Property ContextName As String
        Get
            ' Returns Nothing when no context is selected, as do the other string and icon
            ' getters.
            Return _selectedContext?.Name
        End Get
        Set(ByVal value As String)
            If _selectedContext IsNot Nothing AndAlso Not String.Equals(_selectedContext.Name, value) Then
                _selectedContext.Name = value
                OnContextChanged()

                ' Also renames the matching pair in the parent list, so the parent picker shows
                ' the new name without a reload.
                _parentContexts.FirstOrDefault(Function(x) x.Value = _selectedContext.ContextUID).Name = value
            End If
        End Set
    End Property

    Public Property ContextShortName As String
        Get
            Return _selectedContext?.Shortname
        End Get
        Set(ByVal value As String)
            If _selectedContext IsNot Nothing AndAlso Not String.Equals(_selectedContext.Shortname, value) Then
                _selectedContext.Shortname = value
                OnContextChanged()
            End If
        End Set
    End Property

    Public Property ContextSortId As Integer
        Get
            ' Falls back to 0 when nothing is selected.
            Return If(_selectedContext?.SortId, 0)
        End Get
        Set(ByVal value As Integer)
            If _selectedContext IsNot Nothing AndAlso _selectedContext.SortId <> value Then
                _selectedContext.SortId = value
                OnContextChanged()
            End If
        End Set
    End Property

    Public Property ContextColor As Integer
        Get
            ' Falls back to -1 when nothing is selected, the same value CreateContext gives a new
            ' context.
            Return If(_selectedContext?.Color, -1)
        End Get
        Set(ByVal value As Integer)
            If _selectedContext IsNot Nothing AndAlso _selectedContext.Color <> value Then
                _selectedContext.Color = value
                OnContextChanged()
            End If
        End Set
    End Property

    Public Property ContextNote As String
        Get
            Return _selectedContext?.Note
        End Get
        Set(ByVal value As String)
            If _selectedContext IsNot Nothing AndAlso Not String.Equals(_selectedContext.Note, value) Then
                _selectedContext.Note = value
                OnContextChanged()
            End If
        End Set
    End Property

    Public Property ContextParent As Guid
        Get
            ' Falls back to Guid.Empty, the value of the first entry in ParentContexts.
            Return If(_selectedContext?.ParentUID, Guid.Empty)
        End Get
        Set(ByVal value As Guid)
            If _selectedContext IsNot Nothing AndAlso IsDifferent(value, _selectedContext.ParentUID) AndAlso _selectedContext.ParentUID <> value Then
                _selectedContext.ParentUID = value
                OnContextChanged()
            End If
        End Set
    End Property

    Public Property ContextSymbolUID As Guid
        Get
            Return If(_selectedContext?.SymbolUID, Guid.Empty)
        End Get
        Set(ByVal value As Guid)
            ' Compares through IsDifferent and stores the result of GetNullableGuid rather than
            ' the raw value; SelectSymbol sets this property after copying the icon.
            If _selectedContext IsNot Nothing AndAlso IsDifferent(_selectedContext.SymbolUID, value) Then
                _selectedContext.SymbolUID = GetNullableGuid(value)
                OnContextChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property IsContextSelected As Boolean
        Get
            Return _selectedContext IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Has no setter; SelectSymbol changes the icon on the entity directly and then raises the
    ''' change for this property itself.
    ''' </summary>
    Public ReadOnly Property ContextIcon As Byte()
        Get
            Return _selectedContext?.Icon
        End Get
    End Property


    ''' <summary>
    ''' CallerMemberName fills propertyName with the calling member, so a call from the ContextNote
    ''' setter raises "ContextNote" without the caller passing a name.
    ''' </summary>
    Private Sub OnContextChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        _repository.TaskContext.MarkAsChanged(_selectedContext)
        HasChanges = True
        OnPropertyChanged(propertyName)
    End Sub

    Public Sub CreateContext()
        ' The new context goes after the highest existing SortId: with SortIds 1, 4 and 2 it gets
        ' 5; with an empty or missing list it gets 1.
        Dim sortId As Integer = If(_contexts IsNot Nothing AndAlso _contexts.Count > 0, _contexts.Max(Function(x) x.SortId) + 1, 1)
        Dim newEntity As New Models.TaskManagement.TaskContext With {
            .[Name] = "Neuer Kontext",
            .[Color] = -1,
            .ContextUID = Guid.NewGuid,
            .Shortname = "NK",
            .SortId = sortId
        }

        ' The entity is registered with the repository before it enters the lists, and selecting
        ' it last raises the full set of editor notifications.
        _repository.TaskContext.Add(newEntity)
        HasChanges = True
        _contexts.Add(newEntity)
        _parentContexts.Add(New NameValuePair(Of Guid)(newEntity.Name, newEntity.ContextUID))
        Me.SelectedContext = newEntity
    End Sub

    Public Sub DeleteContext()
        If _selectedContext IsNot Nothing Then
            _repository.TaskContext.Delete(_selectedContext)
            HasChanges = True
            ' The reference is kept because removing the item from the bound list may clear the
            ' selection.
            Dim lastContextSelected As Models.TaskManagement.TaskContext = _selectedContext

            ' Will set selected context to Nothing
            _contexts.Remove(lastContextSelected)
            ' Removes the parent-list pair that carries the deleted context's UID.
            _parentContexts.Remove(_parentContexts.FirstOrDefault(Function(x) x.Value = lastContextSelected.ContextUID))

            ' In this case we set the selection again
            If Equals(_selectedContext, lastContextSelected) Then
                ' Falls back to the first remaining context, or Nothing when the list is now
                ' empty; the setter announces the new selection to the editors.
                Me.SelectedContext = _contexts.FirstOrDefault
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the symbol command for a choice; a Nothing result, as from a cancelled pick, leaves the
    ''' context untouched.
    ''' </summary>
    Public Sub SelectSymbol()
        If _selectedContext IsNot Nothing Then
            If _selectSymbolCommand IsNot Nothing Then
                Dim symbol As Symbol = _selectSymbolCommand.GetSymbol()
                If symbol IsNot Nothing Then
                    _selectedContext.Icon = symbol.SymbolSmall
                    ' Assigned through the property rather than the field, so the context is
                    ' marked changed and HasChanges is set.
                    ContextSymbolUID = symbol.SymbolUID
                    OnPropertyChanged(NameOf(ContextIcon))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs on a pool thread from LoadDataAsync. It sorts by SortId, then Name: entries (2,"B"),
    ''' (1,"Z"), (2,"A") come out as Z, A, B. The parent list is built in that same order, behind
    ''' the Guid.Empty entry.
    ''' </summary>
    Private Function GetContexts() As Tuple(Of BindingList(Of Models.TaskManagement.TaskContext), BindingList(Of NameValuePair(Of Guid)))
        Dim currentContexts As IList(Of Models.TaskManagement.TaskContext) = _repository.TaskContext.GetCurrentContexts(False)
        Dim lstContext As List(Of Models.TaskManagement.TaskContext) = currentContexts.OrderBy(Function(context) context.SortId).ThenBy(Function(context) context.Name).ToList
        Dim bindingContext As BindingList(Of Models.TaskManagement.TaskContext) = New BindingList(Of Models.TaskManagement.TaskContext)(lstContext)

        Dim lstParentContextsToReturn As New List(Of NameValuePair(Of Guid))
        lstParentContextsToReturn.Add(New NameValuePair(Of Guid)("Keiner", Guid.Empty))
        lstParentContextsToReturn.AddRange(lstContext.Select(Function(x) New NameValuePair(Of Guid)(x.Name, x.ContextUID)))

        Dim bindingParentContext As BindingList(Of NameValuePair(Of Guid)) = New BindingList(Of NameValuePair(Of Guid))(CType(lstParentContextsToReturn, IList(Of NameValuePair(Of Guid))))
        Return New Tuple(Of BindingList(Of Models.TaskManagement.TaskContext), BindingList(Of NameValuePair(Of Guid)))(bindingContext, bindingParentContext)
    End Function

    Public Async Function LoadDataAsync() As Task
        Try
            ' IsBusy is cleared in Finally, so it drops again whether the load succeeds or throws.
            IsBusy = True
            Dim result = Await Task.Run(Function() GetContexts())
            ' The parent choices are assigned before Contexts, so they are already in place when
            ' the context list change is raised.
            ParentContexts = result.Item2
            Contexts = result.Item1
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadDataAsync))

        Finally
            IsBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Pending adds, deletes and changes recorded in the unit of work are written in one
    ''' SaveChanges call on a pool thread.
    ''' </summary>
    Public Async Function SaveDataAsync() As Task(Of Boolean)
        ' This method is called via Dispatch, we don't need to set IsBusy
        Await Task.Run(AddressOf _repository.SaveChanges)
    End Function
End Class

End Namespace
