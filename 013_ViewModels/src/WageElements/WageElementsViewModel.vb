' Backs an editing screen for wage elements. It loads the elements for the current visibility
' level together with their monthly payment dates. It exposes the selected element's fields as
' separate bindable properties and records edits in a unit of work that SaveChangesAsync writes
' out. Selecting an element rebuilds PaymentDates from the cached _allPaymentDates list, and each
' wrapped date reports its edits back through OnPaymentChanged. Every edit marks the entity as
' changed in the repository and sets HasChanges, which is cleared only after a successful save.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums.WageElements
Imports Models.Common
Imports Models.EmployeesAdministration
Imports ViewModels.Services

Namespace WageElements
    ''' <summary>
    ''' Works on one selected element at a time. All Element* properties read and write through
    ''' _selectedElement and fall back to fixed defaults while it is Nothing.
    ''' </summary>
    Public Class WageElementsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Unit of work shared by all edits: element changes go to its Elements set, payment-date
        ''' changes to its PaymentDates set, and SaveAsync writes both together.
        ''' </summary>
        Private ReadOnly _repository As IWageElementsUnitOfWork
        ''' <summary>
        ''' Supplies optional services; the exception handler, localization and environment provider
        ''' are each reached through ?. so a Nothing result from the factory is tolerated.
        ''' </summary>
        Private ReadOnly _services As IServicesFactory

        '*** The constructor

        ''' <summary>
        ''' Creates a new wage elements viewmodel
        ''' </summary>
        ''' <param name="repository">The repository unit of work to work with</param>
        ''' <param name="services">Services factory instance</param>
        ''' <exception cref="ArgumentNullException">Whenever <paramref name="repository"/> or <paramref name="services"/> are <c>null</c></exception>
        Public Sub New(ByVal repository As IWageElementsUnitOfWork, ByVal services As IServicesFactory)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))

            _repository = repository
            _services = services

            ' Falls back to German names when the factory returns Nothing, so the combo box lists
            ' always get display names.
            Dim names As IEnumNamesService = If(services.GetEnumNamesService(), New GermanEnumNamesService())

            ' Each list pairs enum members with a display name from the names service and an
            ' Integer value. The lists are built once here and shared by every selection.
            _Benefits = NameValuePair(Of EmployeeBenefits).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _InsuranceFees = NameValuePair(Of InsuranceFees).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _PaymentDayOptions = NameValuePair(Of PaymentDayOptions).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _Tariffs = NameValuePair(Of Tariffs).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _Taxes = NameValuePair(Of Tax).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _TaxBases = NameValuePair(Of TaxBase).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
            _Visibilities = NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel).CreateList(Function(x) names.GetName(x), Function(x) CInt(x.Value))
        End Sub

        '*** Property accessor: combo box sources

        Private ReadOnly _Benefits As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.EmployeeBenefits))

        Public ReadOnly Property Benefits As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.EmployeeBenefits))
            Get
                Return _Benefits
            End Get
        End Property

        Private ReadOnly _InsuranceFees As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.InsuranceFees))

        Public ReadOnly Property InsuranceFees As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.InsuranceFees))
            Get
                Return _InsuranceFees
            End Get
        End Property

        Private ReadOnly _PaymentDayOptions As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.PaymentDayOptions))

        Public ReadOnly Property PaymentDayOptions As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.PaymentDayOptions))
            Get
                Return _PaymentDayOptions
            End Get
        End Property

        Private ReadOnly _Tariffs As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.Tariffs))

        Public ReadOnly Property Tariffs As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.Tariffs))
            Get
                Return _Tariffs
            End Get
        End Property

        Private ReadOnly _Taxes As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.Tax))

        Public ReadOnly Property Taxes As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.Tax))
            Get
                Return _Taxes
            End Get
        End Property

        Private ReadOnly _TaxBases As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.TaxBase))

        Public ReadOnly Property TaxBases As IList(Of NameValuePair(Of HumanResourcesEnums.WageElements.TaxBase))
            Get
                Return _TaxBases
            End Get
        End Property

        Private ReadOnly _Visibilities As IList(Of NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel))

        Public ReadOnly Property Visibilities As IList(Of NameValuePair(Of HumanResourcesEnums.Sichtbarkeitslevel))
            Get
                Return _Visibilities
            End Get
        End Property

        '*** Property accessor : selected element

        Private ReadOnly _wageElements As New ObservableCollection(Of WageElement)

        ''' <summary>
        ''' Master list bound to the element selector; LoadDataAsync fills it and CreateWageElement
        ''' appends to it.
        ''' </summary>
        Public ReadOnly Property WageElements As ObservableCollection(Of WageElement)
            Get
                Return _wageElements
            End Get
        End Property

        Private _selectedElement As WageElement
        Public Property SelectedElement As WageElement
            Get
                Return _selectedElement
            End Get
            Set(value As WageElement)
                ' The field is assigned before any notification, so each Element* getter already
                ' reads the new element when the view re-queries it.
                If Not Equals(_selectedElement, value) Then
                    _selectedElement = value
                    OnPropertyChanged(NameOf(ElementBenefits))
                    OnPropertyChanged(NameOf(ElementColor))
                    OnPropertyChanged(NameOf(ElementInsurance))
                    OnPropertyChanged(NameOf(ElementName))
                    OnPropertyChanged(NameOf(ElementSortId))
                    OnPropertyChanged(NameOf(ElementTariffs))
                    OnPropertyChanged(NameOf(ElementTax))
                    OnPropertyChanged(NameOf(ElementTaxBase))
                    OnPropertyChanged(NameOf(ElementVisibility))
                    ' Rebuilds PaymentDates for the new element before SelectedElement is
                    ' announced, so listeners of that notification already see the matching dates.
                    SetPaymentDates(value)
                    OnPropertyChanged(NameOf(SelectedElement))
                End If
            End Set
        End Property

        Public Property ElementBenefits As HumanResourcesEnums.WageElements.EmployeeBenefits
            Get
                ' Enum getters return 0 when nothing is selected. Setters ignore writes while
                ' nothing is selected, and also writes equal to the current value, so no change is
                ' recorded in either case.
                Return If(_selectedElement Is Nothing, 0, _selectedElement.Benefits)
            End Get
            Set(value As HumanResourcesEnums.WageElements.EmployeeBenefits)
                If _selectedElement Is Nothing OrElse value = _selectedElement.Benefits Then Return
                _selectedElement.Benefits = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementColor As Integer
            Get
                ' -1 matches the Color that CreateWageElement gives a new element.
                Return If(_selectedElement Is Nothing, -1, _selectedElement.Color)
            End Get
            Set(value As Integer)
                If _selectedElement Is Nothing OrElse value = _selectedElement.Color Then Return
                _selectedElement.Color = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementInsurance As HumanResourcesEnums.WageElements.InsuranceFees
            Get
                Return If(_selectedElement Is Nothing, 0, _selectedElement.InsuranceFees)
            End Get
            Set(value As HumanResourcesEnums.WageElements.InsuranceFees)
                If _selectedElement Is Nothing OrElse value = _selectedElement.InsuranceFees Then Return
                _selectedElement.InsuranceFees = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementName As String
            Get
                ' Nothing when no element is selected.
                Return _selectedElement?.Name
            End Get
            Set(ByVal value As String)
                ' The value goes through GetCuttedString with 255 before comparing. An input that
                ' equals the stored name after that step records no change.
                value = GetCuttedString(value, 255)
                If _selectedElement Is Nothing OrElse String.Equals(value, _selectedElement.Name) Then Return
                _selectedElement.Name = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementSortId As Integer
            Get
                Return If(_selectedElement Is Nothing, 0, _selectedElement.SortId)
            End Get
            Set(value As Integer)
                If _selectedElement Is Nothing OrElse value = _selectedElement.SortId Then Return
                _selectedElement.SortId = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementTariffs As HumanResourcesEnums.WageElements.Tariffs
            Get
                Return If(_selectedElement Is Nothing, 0, _selectedElement.Tariffs)
            End Get
            Set(value As HumanResourcesEnums.WageElements.Tariffs)
                If _selectedElement Is Nothing OrElse value = _selectedElement.Tariffs Then Return
                _selectedElement.Tariffs = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementTax As HumanResourcesEnums.WageElements.Tax
            Get
                ' Unlike the other enum getters, this one falls back to 2 rather than 0.
                Return If(_selectedElement Is Nothing, 2, _selectedElement.Tax)
            End Get
            Set(value As HumanResourcesEnums.WageElements.Tax)
                If _selectedElement Is Nothing OrElse value = _selectedElement.Tax Then Return
                _selectedElement.Tax = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementTaxBase As HumanResourcesEnums.WageElements.TaxBase
            Get
                Return If(_selectedElement Is Nothing, 0, _selectedElement.TaxBase)
            End Get
            Set(value As HumanResourcesEnums.WageElements.TaxBase)
                If _selectedElement Is Nothing OrElse value = _selectedElement.TaxBase Then Return
                _selectedElement.TaxBase = value
                OnElementChanged()
            End Set
        End Property

        Public Property ElementVisibility As HumanResourcesEnums.Sichtbarkeitslevel
            Get
                Return If(_selectedElement Is Nothing, 0, _selectedElement.Visibility)
            End Get
            Set(value As HumanResourcesEnums.Sichtbarkeitslevel)
                If _selectedElement Is Nothing OrElse value = _selectedElement.Visibility Then Return
                _selectedElement.Visibility = value
                OnElementChanged()
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName supplies the calling setter's name, so the ElementColor setter, for
        ''' example, raises PropertyChanged for "ElementColor" without passing it.
        ''' </summary>
        Private Sub OnElementChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            ' Registers the selected element with the unit of work; every caller has already
            ' checked that _selectedElement is not Nothing.
            _repository.Elements.MarkAsChanged(_selectedElement)
            HasChanges = True
            OnPropertyChanged(propertyName)
        End Sub

        '*** Property accessor : Payment dates for selected element

        Private ReadOnly _allPaymentDates As New List(Of WageElementPaymentDate)

        ''' <summary>
        ''' Holds wrappers around the selected element's dates and is rebuilt by SetPaymentDates on
        ''' each selection change. The dates themselves stay in _allPaymentDates.
        ''' </summary>
        Private ReadOnly _paymentDates As New ObservableCollection(Of PaymentDateViewModel)
        ''' <summary>
        ''' Gets a collection with the <see cref="WageElementPaymentDate"/>s of the selected <see cref="WageElement"/>
        ''' </summary>
        Public ReadOnly Property PaymentDates As ObservableCollection(Of PaymentDateViewModel)
            Get
                Return _paymentDates
            End Get
        End Property

        Private _selectedPaymentDate As WageElementPaymentDate
        ''' <summary>
        ''' Gets or sets the selected <see cref="WageElementPaymentDate"/>
        ''' </summary>
        Public Property SelectedPaymentDate As WageElementPaymentDate
            Get
                Return _selectedPaymentDate
            End Get
            Set(value As WageElementPaymentDate)
                If Equals(value, _selectedPaymentDate) Then Return
                _selectedPaymentDate = value
                OnPropertyChanged()
            End Set
        End Property

        Private Sub SetPaymentDates(ByVal element As WageElement)
            ' Cleared first so that selecting Nothing leaves an empty list instead of the previous
            ' element's dates.
            _paymentDates.Clear()

            If element Is Nothing Then Return

            ' Linear scan over all cached dates, keeping those whose ElementId matches. The order
            ' follows _allPaymentDates, which LoadDataAsync sorts by element and month.
            For Each paymentDate In _allPaymentDates
                If paymentDate.ElementId = element.Id Then _paymentDates.Add(New PaymentDateViewModel(paymentDate, AddressOf OnPaymentChanged))
            Next
        End Sub

        ''' <summary>
        ''' Callback handed to each PaymentDateViewModel; it registers the edited date with the unit
        ''' of work and flags unsaved changes.
        ''' </summary>
        Private Sub OnPaymentChanged(ByVal payment As WageElementPaymentDate)
            _repository.PaymentDates.MarkAsChanged(payment)
            HasChanges = True
        End Sub

        '*** Property accessor: can add wage element

        Public ReadOnly Property CanAddWageElement As Boolean
            Get
                ' Always True, so the guard in CreateWageElement never returns early.
                Return True
            End Get
        End Property

        Public Sub CreateWageElement()
            If Not CanAddWageElement Then Return

            ' The next sort position is one past the highest existing SortId; for example, SortIds
            ' 3 and 7 give 8. With no elements it starts at 1.
            Dim newSortId As Integer = 1

            If _wageElements.Count <> 0 Then
                newSortId = _wageElements.Max(Function(x) x.SortId) + 1
            End If

            ' A fresh Guid is assigned here so the payment dates below can reference the element
            ' by ElementId before anything is saved.
            Dim newWageElement As New WageElement() With {
                .Color = -1,
                .Id = Guid.NewGuid(),
                .Name = "Neuer Lohnbestandteil",
                .SortId = newSortId
            }

            _repository.Elements.Add(newWageElement)

            ' Creates one payment date per month, 1 through 12, each with an Undefined day option
            ' and linked to the new element.
            For month As Byte = 1 To 12
                Dim newPaymentDate As New WageElementPaymentDate() With {
                    .DayOption = HumanResourcesEnums.WageElements.PaymentDayOptions.Undefined,
                    .ElementId = newWageElement.Id,
                    .Id = Guid.NewGuid(),
                    .Month = month
                }
                _repository.PaymentDates.Add(newPaymentDate)
                ' Also added to the cache because SetPaymentDates reads only _allPaymentDates;
                ' without this the new element would show no dates.
                _allPaymentDates.Add(newPaymentDate)
            Next

            HasChanges = True

            _wageElements.Add(newWageElement)

            ' Selecting last means the element and its twelve dates are already in place when
            ' SetPaymentDates runs through the setter.
            SelectedElement = newWageElement
        End Sub

        '*** Data loading

        Public Async Function LoadDataAsync() As Task
            ' BusyOperations is a counter, so overlapping loads and saves each add and remove
            ' their own share. The Finally block keeps it balanced on failure too.
            BusyOperations += 1

            Try
                ' All caches are emptied before the query, so a failed load leaves empty lists
                ' rather than stale ones.
                _allPaymentDates.Clear()
                _paymentDates.Clear()
                _wageElements.Clear()

                ' get wage elements and their payment dates from DB
                Dim elements As List(Of WageElement) = Await GetWageElements()
                ' The HashSet removes duplicate ids before they are passed to the payment-date
                ' query.
                Dim elementIds As New HashSet(Of Guid)(elements.Select(Function(x) x.Id))
                Dim dates = Await GetPaymentDates(elementIds)

                ' add data in main thread
                _allPaymentDates.AddRange(dates)

                ' This method awaits without ConfigureAwait(False), so updates to the bound
                ' collections run on the calling context even though the helper methods continue
                ' off it.
                For Each element In elements
                    _wageElements.Add(element)
                Next
            Catch ex As Exception
                ' Errors go to the exception handler with a localized message; if the factory
                ' returns no handler, nothing further happens.
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Private Async Function GetWageElements() As Task(Of List(Of WageElement))
            ' The elements are filtered by the environment provider's visibility level; when no
            ' provider is available, the Jeder level is used.
            Dim visibility As HumanResourcesEnums.Sichtbarkeitslevel = If(_services.GetEnvironmentProvider()?.GetVisibilityLevel(), HumanResourcesEnums.Sichtbarkeitslevel.Jeder)
            Dim elements As IList(Of WageElement) = Await _repository.Elements.GetWageElementsAsync(visibility).ConfigureAwait(False)

            ' Sorted by SortId, with Name breaking ties, so the list follows the stored sort
            ' positions.
            Return elements _
                .OrderBy(Function(element) element.SortId) _
                .ThenBy(Function(element) element.Name) _
                .Select(Function(element) element _
            ).ToList()
        End Function

        Private Async Function GetPaymentDates(ByVal elementIds As IEnumerable(Of Guid)) As Task(Of IEnumerable(Of WageElementPaymentDate))
            Dim paymentDates As IList(Of WageElementPaymentDate) = Await _repository.PaymentDates.GetPaymentDatesAsync(elementIds).ConfigureAwait(False)

            ' Ordering by element and then month keeps each element's dates in month order in the
            ' cache. The sequence is deferred and is enumerated when LoadDataAsync adds it to
            ' _allPaymentDates.
            Return paymentDates _
                .OrderBy(Function(payment) payment.ElementId) _
                .ThenBy(Function(payment) payment.Month) _
                .Select(Function(payment) payment)
        End Function

        '*** Command: Save changes

        Private _isSaving As Boolean = False
        Public Async Function SaveChangesAsync() As Task
            ' _isSaving turns away a second call while a save is still awaiting, for example from
            ' a repeated command. Finally resets it even when SaveAsync throws.
            If _isSaving Then Return

            _isSaving = True

            Try
                BusyOperations += 1

                Await _repository.SaveAsync()

                ' Reached only after SaveAsync completes. On an exception HasChanges stays True,
                ' so the edits remain flagged for another attempt.
                HasChanges = False
            Catch ex As Exception
                _services.GetExceptionHandler()?.HandleException(_services.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
            Finally
                _isSaving = False
                BusyOperations -= 1
            End Try
        End Function
    End Class
End Namespace
