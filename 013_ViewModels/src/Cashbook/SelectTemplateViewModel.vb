' Lets the user pick booking templates from one template set of a money account. LoadDataAsync
' queries the sets and their templates on a background task, stores every template, then assigns
' Sets. Assigning Sets selects the first set, and selecting a set rebuilds SetTemplates as
' wrappers that all start checked. Each wrapper's IsSelectedChanged event keeps
' HasSelectedTemplate current, and GetSelectedTemplates returns the checked templates.
Imports ViewModels.Services
Imports Helpers
Imports Models.Cashbook
Imports HumanResourcesEnums

Namespace Cashbook
    Partial Public Class SelectTemplateViewModel
        Inherits ViewModelBase

        Private _repository As ICashbookUnitOfWork
        Private _exceptionHandler As IExceptionHandler
        Private _userVisibility As Sichtbarkeitslevel

        Public Sub New(repository As ICashbookUnitOfWork, Optional services As IServicesFactory = Nothing)
            _repository = Me.ArgumentNull(repository, Nothing, ".ctor")
            ' With no services, errors in LoadDataAsync go unreported and the visibility falls
            ' back to the default value of Sichtbarkeitslevel.
            _exceptionHandler = services?.GetExceptionHandler()
            _userVisibility = (services?.GetEnvironmentProvider()?.GetVisibilityLevel()).GetValueOrDefault()
        End Sub

        Private _sets As IEnumerable(Of BookingTemplateSet)
        Public Property Sets As IEnumerable(Of BookingTemplateSet)
            Get
                Return _sets
            End Get
            Set
                If Not Object.Equals(_sets, Value) Then
                    _sets = Value
                    OnPropertyChanged(NameOf(Sets))
                    ' A null or empty sequence gives Nothing here. Either way SelectedSet changes
                    ' and SetTemplates is rebuilt.
                    SelectedSet = If(Value Is Nothing, Nothing, Value.FirstOrDefault())
                End If
            End Set
        End Property

        Private _selectedSet As BookingTemplateSet
        Public Property SelectedSet As BookingTemplateSet
            Get
                Return _selectedSet
            End Get
            Set
                If Not Object.Equals(_selectedSet, Value) Then
                    _selectedSet = Value
                    OnPropertyChanged(NameOf(SelectedSet))
                    SetSetTemplates()
                End If
            End Set
        End Property

        Private _allTemplates As List(Of BookingTemplate)

        Private Sub SetSetTemplates()
            ' Yields an empty list rather than Nothing, so HasSelectedTemplate becomes False and
            ' bindings can still enumerate.
            If _selectedSet Is Nothing OrElse _allTemplates Is Nothing Then
                SetTemplates = New List(Of Selectable(Of BookingTemplate))()
            Else
                ' Every wrapper starts checked. For example, a set with three templates gives
                ' three checked entries and HasSelectedTemplate True.
                SetTemplates = _allTemplates.
                    Where(Function(x) x.SetUID = _selectedSet.SetUID).
                    Select(Function(x) New Selectable(Of BookingTemplate) With {.IsSelected = True, .SelectableObject = x}).
                    ToList()
            End If
        End Sub

        Private _setTemplates As IEnumerable(Of Selectable(Of BookingTemplate))
        Public Property SetTemplates As IEnumerable(Of Selectable(Of BookingTemplate))
            Get
                Return _setTemplates
            End Get
            Private Set
                ' A freshly built list is a new reference, so each rebuild counts as a change.
                If Not Object.Equals(_setTemplates, Value) Then
                    ' Detaching the old wrappers stops them from updating HasSelectedTemplate
                    ' after they are replaced.
                    If _setTemplates IsNot Nothing Then
                        For Each item In _setTemplates
                            RemoveHandler item.IsSelectedChanged, AddressOf SelectableTemplate_IsSelectedChanged
                        Next
                    End If
                    _setTemplates = Value
                    OnPropertyChanged(NameOf(SetTemplates))
                    If Value IsNot Nothing Then
                        For Each item In Value
                            AddHandler item.IsSelectedChanged, AddressOf SelectableTemplate_IsSelectedChanged
                        Next
                    End If
                    ' Count alone is enough here because new wrappers all start checked.
                    HasSelectedTemplate = Value IsNot Nothing AndAlso Value.Count > 0
                End If
            End Set
        End Property

        Private Sub SelectableTemplate_IsSelectedChanged(sender As Selectable(Of BookingTemplate))
            ' Recomputed from all wrappers rather than from the sender. Unchecking one of three
            ' leaves True, and unchecking the last gives False.
            HasSelectedTemplate = _setTemplates.Where(Function(x) x.IsSelected).Count() > 0
        End Sub

        Public Function GetSelectedTemplates() As IEnumerable(Of BookingTemplate)
            If _setTemplates Is Nothing Then
                ' Returns an empty array, so callers never receive Nothing.
                Return New BookingTemplate() {}
            Else
                Return _setTemplates.Where(Function(x) x.IsSelected).Select(Function(x) x.SelectableObject).ToList()
            End If
        End Function

        Private _hasSelectedTemplate As Boolean
        Public Property HasSelectedTemplate As Boolean
            Get
                Return _hasSelectedTemplate
            End Get
            Set
                If _hasSelectedTemplate <> Value Then
                    _hasSelectedTemplate = Value
                    OnPropertyChanged(NameOf(HasSelectedTemplate))
                End If
            End Set
        End Property

        Public Async Function LoadDataAsync(moneyAccountUID As Guid) As Task
            Try
                IsBusy = True
                ' The repository queries run on a thread-pool task. After the Await, the
                ' assignments below run in the caller's context when one is captured.
                Dim data = Await Task.Factory.StartNew(Function()
                                                           Dim templateSets = _repository.TemplateSets.GetSets(New DefaultTemplateSetsQuery({moneyAccountUID})).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList()
                                                           ' Templates are queried only for the loaded sets'
                                                           ' UIDs and the user's visibility level. Sets are
                                                           ' ordered by SortId then Name, and templates by
                                                           ' SortId.
                                                           Dim bookingTemplates = _repository.Templates.GetTemplates(New DefaultTemplatesQuery(templateSets.Select(Function(x) x.SetUID), _userVisibility)).OrderBy(Function(x) x.SortId).ToList()
                                                           Return New With {.Sets = templateSets, .Templates = bookingTemplates}
                                                       End Function)
                ' Must precede Sets, whose setter cascades into filtering _allTemplates.
                _allTemplates = data.Templates
                Sets = data.Sets
            Catch ex As Exception
                ' On failure, the earlier sets and templates stay in place. The Finally block
                ' still clears IsBusy.
                _exceptionHandler?.HandleException("Fehler beim Laden der Vorlagen", ex, "LoadDataAsync")
            Finally
                IsBusy = False
            End Try
        End Function

    End Class
End Namespace
