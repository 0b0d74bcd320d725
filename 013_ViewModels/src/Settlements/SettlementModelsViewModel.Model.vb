Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Assignment
Imports Models.Common
Imports Models.Settlements
Imports ViewModels.Services
Imports MoneyAccount = Models.Assignment.MoneyAccount

Namespace Settlements
    ''' <summary>
    ''' The settlement models screen: the models and the selected one, its change tracking, and the
    ''' pick lists and their loaders. The selected model's own fields are in the other part.
    ''' </summary>
    Partial Public Class SettlementModelsViewModel

#Region "Fields"

        ''' <summary>
        ''' Reads the models and everything assigned to them, registers added and changed rows, and
        ''' writes all of them in one SaveChanges.
        ''' </summary>
        Private _repository As ISettlementsUnitOfWork
        ''' <summary>
        ''' Optional. When it is Nothing, the ?. calls skip reporting and the caught exception goes
        ''' no further.
        ''' </summary>
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        ''' <summary>
        ''' Optional. Without it, the pick lists built from it get Nothing as names. The data and
        ''' factor sources use EnumNames.GetGermanName and do not depend on it.
        ''' </summary>
        Private _enumNames As IEnumNamesService
        ''' <summary>
        ''' Passed to the money account and booking account queries.
        ''' </summary>
        Private _userVisibility As Sichtbarkeitslevel
        ''' <summary>
        ''' The companies narrow the booking accounts. The businesses and departments narrow the
        ''' money accounts. Each is an empty array rather than Nothing after the constructor.
        ''' </summary>
        Private _filterCompanies As IEnumerable(Of Guid)
        Private _filterBusinesses As IEnumerable(Of Guid)
        Private _filterDepartments As IEnumerable(Of Guid)

        ''' <summary>
        ''' Replaced as a whole by ReloadModelsAsync.
        ''' </summary>
        Private _models As New ObservableCollection(Of SettlementModel)
        ''' <summary>
        ''' Every field setter writes through to this model. While it is Nothing, the getters return
        ''' defaults and the setters do nothing.
        ''' </summary>
        Private _selectedModel As SettlementModel
        ''' <summary>
        ''' False while models are loaded or saved: the setters of the selected model's fields then
        ''' ignore what bound controls write back.
        ''' </summary>
        Private _changesOk As Boolean = True
        ''' <summary>
        ''' Read by ReloadModelsAsync to decide whether deleted models are loaded.
        ''' </summary>
        Private _showDeleted As Boolean
        ''' <summary>
        ''' View state only: switching it on leaves the model untouched, and only switching it off
        ''' writes the model.
        ''' </summary>
        Private _useTimeInterval As Boolean
        Private _isModelSelected As Boolean
        ''' <summary>
        ''' True when the factor source is Festwert or the data source is Zeitkonten. DataSource and
        ''' ModelFactorSource recompute it.
        ''' </summary>
        Private _isFactorSourceFixedValue As Boolean
        Private _canAddAbsenceTypes As Boolean

        ''' <summary>
        ''' The data sources whose models count only the absence types assigned to them.
        ''' </summary>
        Private ReadOnly _absenceDataSources As New HashSet(Of AbrechnungsmodellDatenquellen) From {
            AbrechnungsmodellDatenquellen.Fehlzeiten,
            AbrechnungsmodellDatenquellen.Abwesenheiten
        }

        ' What was loaded for all models; the Set* loaders pick the selected model's part.
        Private _modelAbsenceTypes As IList(Of AbsenceTypeAssignment) = New List(Of AbsenceTypeAssignment)
        ''' <summary>
        ''' Unlike the other lists it starts as Nothing; GetModelItems treats Nothing as no items.
        ''' </summary>
        Private _allDefaultAssignments As IList(Of ModelDefaultAssignment)
        Private _allTypeAssignments As IList(Of TypeAssignment) = New List(Of TypeAssignment)
        Private _allSourceTypes As IList(Of TypeAssignment) = New List(Of TypeAssignment)
        Private _allCalculations As IList(Of EndValueCalculation) = New List(Of EndValueCalculation)
        ''' <summary>
        ''' ExportMoneyAccountId appends newly created options here, so selecting the model again
        ''' before a reload still finds them.
        ''' </summary>
        Private _allExportOptions As IList(Of ModelExportOptions) = New List(Of ModelExportOptions)
        Private _allWageElements As IList(Of ModelWageElementAssignment) = New List(Of ModelWageElementAssignment)
        ''' <summary>
        ''' Holds every booking account of the company filter. SetAccounts narrows it by category
        ''' and group rather than by model id.
        ''' </summary>
        Private _allAccounts As IList(Of BookingAccount) = New List(Of BookingAccount)
        ''' <summary>
        ''' Nothing while the selected model has no export options. The first money account chosen
        ''' creates them.
        ''' </summary>
        Private _exportOptions As ModelExportOptions

        ' The selected model's part of what was loaded.
        Private _absenceTypes As New ObservableCollection(Of AbsenceTypeAssignment)
        Private _defaultAssignments As New ObservableCollection(Of ModelDefaultAssignment)
        Private _typeAssignments As New ObservableCollection(Of TypeAssignment)
        Private _sourceTypes As New ObservableCollection(Of TypeAssignment)
        ''' <summary>
        ''' Each calculation is wrapped in its own view model, which receives the unit of work.
        ''' </summary>
        Private _calculations As New ObservableCollection(Of EndValueCalculationViewModel)
        Private _wageElementAssignments As New ObservableCollection(Of ModelWageElementAssignment)
        Private _accounts As IList(Of BookingAccount) = New List(Of BookingAccount)

        ' Pick lists loaded from the unit of work.
        Private _moneyAccounts As IEnumerable(Of MoneyAccount) = New List(Of MoneyAccount)
        Private _targetMoneyAccounts As IEnumerable(Of MoneyAccount) = New List(Of MoneyAccount)
        Private _surchargeGroups As IList(Of SurchargeGroup) = New List(Of SurchargeGroup)

        ' Pick lists of enum values; those narrowed by the selected model keep the whole list too.
        Private _CalculationOperators As IList(Of NameValuePair(Of HumanResourcesEnums.Settlements.CalculationOperators))
        Private _CalculationValueTypes As IList(Of NameValuePair(Of HumanResourcesEnums.Settlements.CalculationValueTypes))
        Private _DataSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellDatenquellen))
        Private _DurationOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Private _OvertimeSources As IEnumerable(Of NameValuePair(Of MehrarbeitsVergleiche))
        Private _TimeEndedOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Private _TimeStartedOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Private _Targets As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.Settlements.ModelTargets))
        Private _TargetBookingDates As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.Settlements.ModelBookingDate))
        Private _ValueNegationOptions As IEnumerable(Of NameValuePair(Of WerteUmkehren))
        ''' <summary>
        ''' The complete list, whereas _valueSources is the part offered for the current data
        ''' source.
        ''' </summary>
        Private _allValueSources As IList(Of NameValuePair(Of AbrechnungsmodellWerteTypen))
        Private _valueSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellWerteTypen))
        Private _allFactorSources As IList(Of NameValuePair(Of AbrechnungsmodellFaktorquellen))
        Private _factorSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellFaktorquellen))
        ''' <summary>
        ''' Starts empty and is filled by SetCostcenterSources in the constructor, as its cost unit
        ''' counterpart is by SetCostUnitSources.
        ''' </summary>
        Private _costcenterSources As IList(Of NameValuePair(Of Kostenstellenquellen)) = New List(Of NameValuePair(Of Kostenstellenquellen))
        Private _costUnitSources As IList(Of NameValuePair(Of Kostenträgerquellen)) = New List(Of NameValuePair(Of Kostenträgerquellen))

#End Region

        Public Sub New(repository As ISettlementsUnitOfWork, userVisibility As Sichtbarkeitslevel,
                       filterCompanies As IEnumerable(Of Guid), filterBusinesses As IEnumerable(Of Guid), filterDepartments As IEnumerable(Of Guid),
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing,
                       Optional enumNamesConverter As IEnumNamesService = Nothing)
            ' Only the repository is required. The filters and services may be Nothing.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

            _repository = repository
            _userVisibility = userVisibility
            ' Nothing becomes an empty array, so the account queries always get a sequence.
            _filterCompanies = If(filterCompanies, New Guid() {})
            _filterBusinesses = If(filterBusinesses, New Guid() {})
            _filterDepartments = If(filterDepartments, New Guid() {})
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _enumNames = enumNamesConverter

            ' Each value once: the enums give some values a second name.
            _CalculationOperators = CreateList(Of HumanResourcesEnums.Settlements.CalculationOperators)(Function(x) _enumNames?.GetName(x))
            _CalculationValueTypes = CreateList(Of HumanResourcesEnums.Settlements.CalculationValueTypes)(Function(x) _enumNames?.GetName(x))
            ' These names come from EnumNames.GetGermanName, so they exist even without an
            ' enumNamesConverter.
            _DataSources = CreateList(Of AbrechnungsmodellDatenquellen)(Function(x) EnumNames.GetGermanName(x))
            _DurationOptions = CreateList(Of ZeitVergleichsOptionen)(Function(x) _enumNames?.GetName(x))
            ' Three lists of the same enum are built separately, each its own List instance.
            _TimeStartedOptions = CreateList(Of ZeitVergleichsOptionen)(Function(x) _enumNames?.GetName(x))
            _TimeEndedOptions = CreateList(Of ZeitVergleichsOptionen)(Function(x) _enumNames?.GetName(x))
            _OvertimeSources = CreateList(Of MehrarbeitsVergleiche)(Function(x) _enumNames?.GetName(x))
            _Targets = CreateList(Of HumanResourcesEnums.Settlements.ModelTargets)(Function(x) _enumNames?.GetName(x))
            _TargetBookingDates = CreateList(Of HumanResourcesEnums.Settlements.ModelBookingDate)(Function(x) _enumNames?.GetName(x))
            _ValueNegationOptions = CreateList(Of WerteUmkehren)(Function(x) _enumNames?.GetName(x))
            _allValueSources = CreateList(Of AbrechnungsmodellWerteTypen)(Function(x) _enumNames?.GetName(x))
            ' This is the same instance as the complete list until the value sources are narrowed.
            _valueSources = _allValueSources
            _allFactorSources = CreateList(Of AbrechnungsmodellFaktorquellen)(Function(x) EnumNames.GetGermanName(x))
            ' No model is selected yet, so the factor sources are set for AnwesenheitsZeit, which
            ' the DataSource getter also returns without a model.
            SetFactorSources(AbrechnungsmodellDatenquellen.AnwesenheitsZeit)
            ' With no model, IsWorktimeModel is False. The cost centre sources become Keine and
            ' Zuordnungen, and the cost unit sources Keine, Firma and Sparte.
            SetCostcenterSources()
            SetCostUnitSources()
        End Sub

        ''' <summary>
        ''' Enum.GetValues lists the values in order of their underlying numbers. Distinct keeps one
        ''' entry per value, so two names sharing the value 1 give one pair named by getName of that
        ''' value.
        ''' </summary>
        Private Shared Function CreateList(Of T)(getName As NameValuePair(Of T).EnumAsStringDelegate) As List(Of NameValuePair(Of T))
            Return NameValuePair(Of T).CreateList(getName, [Enum].GetValues(GetType(T)).Cast(Of T).Distinct())
        End Function

#Region "Models and change tracking"

        ''' <summary>
        ''' Only ReloadModelsAsync replaces it. The setter compares references and raises nothing
        ''' for the same collection.
        ''' </summary>
        Public Property SettlementModels As ObservableCollection(Of SettlementModel)
            Get
                Return _models
            End Get
            Private Set(value As ObservableCollection(Of SettlementModel))
                If Not Equals(_models, value) Then
                    _models = value
                    OnPropertyChanged(NameOf(SettlementModels))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Marks the selected model for saving and raises the change of the property that changed
        ''' it.
        ''' </summary>
        Private Sub OnModelChanged(propertyName As String)
            ' Called on every field change, so a model edited several times is registered again
            ' each time.
            _repository.Models.MarkAsChanged(_selectedModel)
            HasChanges = True
            OnPropertyChanged(propertyName)
        End Sub

        Public Property IsModelSelected As Boolean
            Get
                Return _isModelSelected
            End Get
            Private Set(value As Boolean)
                If _isModelSelected <> value Then
                    _isModelSelected = value
                    OnPropertyChanged(NameOf(IsModelSelected))
                End If
            End Set
        End Property

        Public Property IsFactorSourceFixedValue As Boolean
            Get
                Return _isFactorSourceFixedValue
            End Get
            Private Set(value As Boolean)
                If _isFactorSourceFixedValue <> value Then
                    _isFactorSourceFixedValue = value
                    OnPropertyChanged(NameOf(IsFactorSourceFixedValue))
                End If
            End Set
        End Property

        Public Property CanAddAbsenceTypes As Boolean
            Get
                Return _canAddAbsenceTypes
            End Get
            Private Set(value As Boolean)
                If _canAddAbsenceTypes <> value Then
                    _canAddAbsenceTypes = value
                    OnPropertyChanged(NameOf(CanAddAbsenceTypes))
                End If
            End Set
        End Property

        ''' <summary>
        ''' True whenever a model is selected. The same holds for the two CanAdd properties below.
        ''' </summary>
        Public ReadOnly Property CanAddDefaultAssigmment As Boolean
            Get
                Return _selectedModel IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanAddTypeAssignments As Boolean
            Get
                Return _selectedModel IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanAddWageElementAssignments As Boolean
            Get
                Return _selectedModel IsNot Nothing
            End Get
        End Property

#End Region

#Region "Fields of the selected model"

        ''' <summary>
        ''' The data source decides which value, factor and cost sources are offered and whether
        ''' absence types can be added.
        ''' </summary>
        Public Property DataSource As AbrechnungsmodellDatenquellen
            Get
                ' Without a model this reads AnwesenheitsZeit, the data source the constructor
                ' used for the factor sources.
                Return If(_selectedModel?.SourceType, AbrechnungsmodellDatenquellen.AnwesenheitsZeit)
            End Get
            Set(value As AbrechnungsmodellDatenquellen)
                ' This guard is shared by all field setters. When bindings write a new model's
                ' values back during a reload or save, _changesOk is False and nothing is
                ' registered. The comparison stops an unchanged value from marking the model and
                ' setting HasChanges.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SourceType <> value Then
                    _selectedModel.SourceType = value
                    OnModelChanged(NameOf(DataSource))
                    ' The source lists are rebuilt only after SourceType was written, because
                    ' IsWorktimeModel and the cost lists read the stored value.
                    SetValueSources()
                    SetFactorSources(value)
                    SetCostcenterSources()
                    SetCostUnitSources()
                    ' Example: switching to Zeitkonten gives True whatever the factor source is.
                    ' Switching from Zeitkonten to another source while the factor source is not
                    ' Festwert gives False.
                    IsFactorSourceFixedValue = (_selectedModel.FactorSource = AbrechnungsmodellFaktorquellen.Festwert OrElse value = AbrechnungsmodellDatenquellen.Zeitkonten)
                    ' Example: Fehlzeiten or Abwesenheiten gives True, and every other source
                    ' gives False.
                    CanAddAbsenceTypes = _absenceDataSources.Contains(value)
                End If
            End Set
        End Property

        Public Property ModelFactorSource As AbrechnungsmodellFaktorquellen
            Get
                ' Without a model this reads Festwert.
                Return If(_selectedModel?.FactorSource, AbrechnungsmodellFaktorquellen.Festwert)
            End Get
            Set(value As AbrechnungsmodellFaktorquellen)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.FactorSource <> value Then
                    _selectedModel.FactorSource = value
                    OnModelChanged(NameOf(ModelFactorSource))
                    IsFactorSourceFixedValue = (value = AbrechnungsmodellFaktorquellen.Festwert OrElse _selectedModel.SourceType = AbrechnungsmodellDatenquellen.Zeitkonten)
                End If
            End Set
        End Property

        Public Property OvertimeSource As MehrarbeitsVergleiche
            Get
                ' In a property of enum type, Nothing converts to the enum's zero value.
                If _selectedModel Is Nothing Then Return Nothing
                Return _selectedModel.OvertimeComparison
            End Get
            Set(value As MehrarbeitsVergleiche)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.OvertimeComparison <> value Then
                    _selectedModel.OvertimeComparison = value
                    OnModelChanged(NameOf(OvertimeSource))
                End If
            End Set
        End Property

        Public Property CostcenterSelection As Kostenstellenquellen
            Get
                ' Without a model this reads Keine, as CostUnitSelection does below.
                Return If(_selectedModel?.CostcenterSelection, Kostenstellenquellen.Keine)
            End Get
            Set(value As Kostenstellenquellen)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.CostcenterSelection <> value Then
                    _selectedModel.CostcenterSelection = value
                    OnModelChanged(NameOf(CostcenterSelection))
                End If
            End Set
        End Property

        Public Property CostUnitSelection As Kostenträgerquellen
            Get
                Return If(_selectedModel?.CostUnitSelection, Kostenträgerquellen.Keine)
            End Get
            Set(value As Kostenträgerquellen)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.CostUnitSelection <> value Then
                    _selectedModel.CostUnitSelection = value
                    OnModelChanged(NameOf(CostUnitSelection))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The duration in hours that DurationOption compares a time with.
        ''' </summary>
        Public Property MinimumWorktime As Single
            Get
                Return If(_selectedModel?.TimesDuration, 0F)
            End Get
            Set(value As Single)
                ' Single values are compared exactly, so any different number counts as a change.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesDuration <> value Then
                    _selectedModel.TimesDuration = value
                    OnModelChanged(NameOf(MinimumWorktime))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The hours a time must lie within the time window; Nothing asks for none.
        ''' </summary>
        Public Property MinimumTimeInInterval As Single?
            Get
                ' Nothing when no model is selected or the model has no minimum.
                Return _selectedModel?.MinimumdurationInTimespan
            End Get
            Set(value As Single?)
                ' The nullable values go through IsDifferent, because <> on Nullables yields
                ' Nothing when either side is Nothing, which an If treats as False.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.MinimumdurationInTimespan, value) Then
                    _selectedModel.MinimumdurationInTimespan = value
                    OnModelChanged(NameOf(MinimumTimeInInterval))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The group the model is shown and printed under; the same field as DisplayGroupName.
        ''' </summary>
        Public Property ModelPrintGroup As String
            Get
                Return _selectedModel?.DisplayGroup
            End Get
            Set(value As String)
                ' String.Equals treats Nothing and an empty string as different, so clearing a
                ' field that held Nothing to an empty string counts as a change.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso Not String.Equals(_selectedModel.DisplayGroup, value) Then
                    _selectedModel.DisplayGroup = value
                    OnModelChanged(NameOf(ModelPrintGroup))
                    ' Raised as well so bindings to DisplayGroupName refresh.
                    OnPropertyChanged(NameOf(DisplayGroupName))
                End If
            End Set
        End Property

        Public Property ModelPrintSort As Integer?
            Get
                Return _selectedModel?.DisplaySort
            End Get
            Set(value As Integer?)
                ' Compared through IsDifferent, as with MinimumTimeInInterval.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.DisplaySort, value) Then
                    _selectedModel.DisplaySort = value
                    OnModelChanged(NameOf(ModelPrintSort))
                End If
            End Set
        End Property

        Public Property ReduceByBreaks As Boolean
            Get
                ' Without a model this reads False, as ReduceByInlcudedOvertime does below.
                Return If(_selectedModel?.ReduceByBreaktime, False)
            End Get
            Set(value As Boolean)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.ReduceByBreaktime <> value Then
                    _selectedModel.ReduceByBreaktime = value
                    OnModelChanged(NameOf(ReduceByBreaks))
                End If
            End Set
        End Property

        Public Property ReduceByInlcudedOvertime As Boolean
            Get
                Return If(_selectedModel?.ReduceByIncludedOvertime, False)
            End Get
            Set(value As Boolean)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.ReduceByIncludedOvertime <> value Then
                    _selectedModel.ReduceByIncludedOvertime = value
                    OnModelChanged(NameOf(ReduceByInlcudedOvertime))
                End If
            End Set
        End Property

        ''' <summary>
        ''' A threshold is stored only while it is in use; switching it off stores Nothing, switching
        ''' it on starts it at 0.
        ''' </summary>
        Public Property UseSummaryThresholdMinimum As Boolean
            Get
                ' Without a model, ?. gives a Nothing Boolean?, and If turns that into False.
                Return If(_selectedModel?.SummaryThresholdMinimum.HasValue, False)
            End Get
            Set(value As Boolean)
                ' Only a switch between on and off acts. Setting on while a threshold is already
                ' stored keeps its amount.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SummaryThresholdMinimum.HasValue <> value Then
                    ' The CType is needed because If(value, 0D, Nothing) would type the result as
                    ' Decimal and store 0 instead of Nothing.
                    _selectedModel.SummaryThresholdMinimum = If(value, 0D, CType(Nothing, Decimal?))
                    OnModelChanged(NameOf(UseSummaryThresholdMinimum))
                    ' Raised so the bound amount shows 0 after either switch.
                    OnPropertyChanged(NameOf(SummaryThresholdMinimum))
                End If
            End Set
        End Property

        Public Property UseSummaryThresholdMaximum As Boolean
            Get
                Return If(_selectedModel?.SummaryThresholdMaximum.HasValue, False)
            End Get
            Set(value As Boolean)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SummaryThresholdMaximum.HasValue <> value Then
                    _selectedModel.SummaryThresholdMaximum = If(value, 0D, CType(Nothing, Decimal?))
                    OnModelChanged(NameOf(UseSummaryThresholdMaximum))
                    OnPropertyChanged(NameOf(SummaryThresholdMaximum))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Written only while UseSummaryThresholdMinimum is on; reads 0 while it is off.
        ''' </summary>
        Public Property SummaryThresholdMinimum As Decimal
            Get
                Return If(_selectedModel?.SummaryThresholdMinimum, 0D)
            End Get
            Set(value As Decimal)
                ' UseSummaryThresholdMinimum being True means a model is selected and the
                ' threshold has a value, so .Value is only read when it exists. While the
                ' threshold is off, written amounts are dropped.
                If UseSummaryThresholdMinimum AndAlso _changesOk AndAlso _selectedModel.SummaryThresholdMinimum.Value <> value Then
                    _selectedModel.SummaryThresholdMinimum = value
                    OnModelChanged(NameOf(SummaryThresholdMinimum))
                End If
            End Set
        End Property

        Public Property SummaryThresholdMaximum As Decimal
            Get
                Return If(_selectedModel?.SummaryThresholdMaximum, 0D)
            End Get
            Set(value As Decimal)
                ' The same rule as for the minimum, applied to the maximum.
                If UseSummaryThresholdMaximum AndAlso _changesOk AndAlso _selectedModel.SummaryThresholdMaximum.Value <> value Then
                    _selectedModel.SummaryThresholdMaximum = value
                    OnModelChanged(NameOf(SummaryThresholdMaximum))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The time of day that TimesStartedOption compares a time's start with, on today's date.
        ''' </summary>
        Public Property TimesStarted As Date
            Get
                ' The stored TimeSpan is shown as today's date plus that time, so a Date control
                ' can bind to it. Example: 07:30 reads as today at 07:30. Without a model it reads
                ' today's midnight.
                Return If(_selectedModel Is Nothing, Date.Now.Date, Date.Now.Date.Add(_selectedModel.TimesStarted))
            End Get
            Set(value As Date)
                ' Only the time of day is compared and stored. Example: a value of yesterday at
                ' 07:30 against a stored 07:30 is no change.
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesStarted <> value.TimeOfDay Then
                    _selectedModel.TimesStarted = value.TimeOfDay
                    OnModelChanged(NameOf(TimesStarted))
                End If
            End Set
        End Property

        Public Property TimesStartedOption As ZeitVergleichsOptionen
            Get
                ' Without a model this reads Nichtpruefen, as TimesEndedOption does below.
                Return If(_selectedModel?.TimesStartedOption, ZeitVergleichsOptionen.Nichtpruefen)
            End Get
            Set(value As ZeitVergleichsOptionen)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesStartedOption <> value Then
                    _selectedModel.TimesStartedOption = value
                    OnModelChanged(NameOf(TimesStartedOption))
                End If
            End Set
        End Property

        Public Property TimesEnded As Date
            Get
                ' Built from the stored end time in the same way as TimesStarted.
                Return If(_selectedModel Is Nothing, Date.Now.Date, Date.Now.Date.Add(_selectedModel.TimesEnded))
            End Get
            Set(value As Date)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesEnded <> value.TimeOfDay Then
                    _selectedModel.TimesEnded = value.TimeOfDay
                    OnModelChanged(NameOf(TimesEnded))
                End If
            End Set
        End Property

        Public Property TimesEndedOption As ZeitVergleichsOptionen
            Get
                Return If(_selectedModel?.TimesEndedOption, ZeitVergleichsOptionen.Nichtpruefen)
            End Get
            Set(value As ZeitVergleichsOptionen)
                If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesEndedOption <> value Then
                    _selectedModel.TimesEndedOption = value
                    OnModelChanged(NameOf(TimesEndedOption))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Switching the time window off gives the model the whole day back: 00:00:00 to 23:59:59
        ''' without the next-day flag.
        ''' </summary>
        Public Property UseTimeInterval As Boolean
            Get
                Return _useTimeInterval
            End Get
            Set(value As Boolean)
                ' The setter exits without a model, while loading or saving, or when the value is
                ' unchanged.
                If _selectedModel Is Nothing OrElse Not _changesOk OrElse _useTimeInterval = value Then Exit Property
                _useTimeInterval = value
                ' Raised before the model is written. Switching on stops here and leaves the
                ' stored interval as it is.
                OnPropertyChanged(NameOf(UseTimeInterval))
                If Not value Then
                    _selectedModel.IntervalStart = New TimeSpan(0, 0, 0)
                    _selectedModel.IntervalEnd = New TimeSpan(23, 59, 59)
                    _selectedModel.IsEndtimeOfFollowDay = False
                    ' One OnModelChanged registers the whole model. The other two only raise their
                    ' changes.
                    OnModelChanged(NameOf(IntervalStart))
                    OnPropertyChanged(NameOf(IntervalEnd))
                    OnPropertyChanged(NameOf(IsIntervalEndOnNextDay))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The money account of the selected model's export options; the first account chosen
        ''' creates the options.
        ''' </summary>
        Public Property ExportMoneyAccountId As Guid
            Get
                Return If(_exportOptions?.MoneyAccountId, Guid.Empty)
            End Get
            Set(value As Guid)
                Dim nullableGuid = GetNullableGuid(value)
                ' Without options, the current account counts as Nothing, so choosing an account
                ' is a change.
                If _selectedModel Is Nothing OrElse Not _changesOk OrElse Not IsDifferent(_exportOptions?.MoneyAccountId, nullableGuid) Then Exit Property
                ' New options get the model's id. They are appended to the list of all options so
                ' a later SetExportOptions finds them, and added to the unit of work so they are
                ' inserted on save.
                If _exportOptions Is Nothing Then
                    _exportOptions = New ModelExportOptions With {.ModelId = _selectedModel.SettlementModelUID}
                    _allExportOptions.Add(_exportOptions)
                    _exportOptions.MoneyAccountId = nullableGuid
                    _repository.ExportOptions.Add(_exportOptions)
                Else
                    ' Existing options are only registered as changed.
                    _exportOptions.MoneyAccountId = nullableGuid
                    _repository.ExportOptions.MarkAsChanged(_exportOptions)
                End If
                ' HasChanges is set directly, because OnModelChanged would register the model,
                ' which itself did not change.
                HasChanges = True
                OnPropertyChanged(NameOf(ExportMoneyAccountId))
            End Set
        End Property

#End Region

#Region "Lists of the selected model"

        ''' <summary>
        ''' These private setters raise their change on every assignment, even for the same
        ''' collection.
        ''' </summary>
        Public Property AbsenceTypes As ObservableCollection(Of AbsenceTypeAssignment)
            Get
                Return _absenceTypes
            End Get
            Private Set(value As ObservableCollection(Of AbsenceTypeAssignment))
                _absenceTypes = value
                OnPropertyChanged(NameOf(AbsenceTypes))
            End Set
        End Property

        Public Property DefaultAssignments As ObservableCollection(Of ModelDefaultAssignment)
            Get
                Return _defaultAssignments
            End Get
            Private Set(value As ObservableCollection(Of ModelDefaultAssignment))
                _defaultAssignments = value
                OnPropertyChanged(NameOf(DefaultAssignments))
            End Set
        End Property

        Public Property TypeAssignments As ObservableCollection(Of TypeAssignment)
            Get
                Return _typeAssignments
            End Get
            Private Set(value As ObservableCollection(Of TypeAssignment))
                _typeAssignments = value
                OnPropertyChanged(NameOf(TypeAssignments))
            End Set
        End Property

        Public Property SourceTypes As ObservableCollection(Of TypeAssignment)
            Get
                Return _sourceTypes
            End Get
            Private Set(value As ObservableCollection(Of TypeAssignment))
                _sourceTypes = value
                OnPropertyChanged(NameOf(SourceTypes))
            End Set
        End Property

        Public Property Calculations As ObservableCollection(Of EndValueCalculationViewModel)
            Get
                Return _calculations
            End Get
            Private Set(value As ObservableCollection(Of EndValueCalculationViewModel))
                _calculations = value
                OnPropertyChanged(NameOf(Calculations))
            End Set
        End Property

        Public Property WageElementAssignments As ObservableCollection(Of ModelWageElementAssignment)
            Get
                Return _wageElementAssignments
            End Get
            Private Set(value As ObservableCollection(Of ModelWageElementAssignment))
                _wageElementAssignments = value
                OnPropertyChanged(NameOf(WageElementAssignments))
            End Set
        End Property

        ''' <summary>
        ''' The booking accounts of the selected model's account category and group.
        ''' </summary>
        Public Property Accounts As IList(Of BookingAccount)
            Get
                Return _accounts
            End Get
            Private Set(value As IList(Of BookingAccount))
                _accounts = value
                OnPropertyChanged(NameOf(Accounts))
            End Set
        End Property

        Public ReadOnly Property FactorSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellFaktorquellen))
            Get
                Return _factorSources
            End Get
        End Property

        Private Sub SetTypeAssignments()
            ' The assignments are sorted by TypeSortId, then by TypeName. SetSourceTypes below
            ' builds its list the same way.
            TypeAssignments = New ObservableCollection(Of TypeAssignment)(GetModelItems(_allTypeAssignments, Function(x) x.ModelUID).OrderBy(Function(x) x.TypeSortId).ThenBy(Function(x) x.TypeName))
        End Sub

        Private Sub SetSourceTypes()
            SourceTypes = New ObservableCollection(Of TypeAssignment)(GetModelItems(_allSourceTypes, Function(x) x.ModelUID).OrderBy(Function(x) x.TypeSortId).ThenBy(Function(x) x.TypeName))
        End Sub

        ''' <summary>
        ''' Each end value calculation of the model in its order; a change to one marks the screen as
        ''' changed.
        ''' </summary>
        Private Sub SetCalculations()
            ' The calculations are ordered by SortId.
            Dim modelCalculations = GetModelItems(_allCalculations, Function(x) x.ModelId).OrderBy(Function(x) x.SortId)
            ' Editing a calculation only sets HasChanges. Each wrapped view model gets the unit of
            ' work to register its own calculation.
            Calculations = New ObservableCollection(Of EndValueCalculationViewModel)(
                modelCalculations.Select(Function(x) New EndValueCalculationViewModel(_repository, x, Sub() HasChanges = True)))
        End Sub

        Private Sub SetWageElements(model As SettlementModel)
            ' The items are taken for _selectedModel through GetModelItems, then sorted by
            ' ElementSortId and ElementName.
            WageElementAssignments = New ObservableCollection(Of ModelWageElementAssignment)(GetModelItems(_allWageElements, Function(x) x.ModelId).OrderBy(Function(x) x.ElementSortId).ThenBy(Function(x) x.ElementName))
        End Sub

        Private Sub SetExportOptions(model As SettlementModel)
            ' The first export options of the model, or Nothing. The notification makes
            ' ExportMoneyAccountId show that account or Guid.Empty.
            _exportOptions = GetModelItems(_allExportOptions, Function(x) x.ModelId).FirstOrDefault()
            OnPropertyChanged(NameOf(ExportMoneyAccountId))
        End Sub

        ''' <summary>
        ''' An account counts when it has the model's category and group; a model without a category
        ''' or group is not narrowed by it.
        ''' </summary>
        Private Sub SetAccounts()
            If _selectedModel Is Nothing Then
                Accounts = New List(Of BookingAccount)
                Return
            End If
            Dim categoryId = _selectedModel.AccountCategoryId
            Dim groupId = _selectedModel.AccountGroupId
            ' Example: a model with category C1 and no group gets every account of category C1,
            ' whatever its group. A model with neither gets all accounts.
            Accounts = _allAccounts.Where(Function(x) (Not categoryId.HasValue OrElse categoryId.Equals(x.CategoryId)) AndAlso
                                                      (Not groupId.HasValue OrElse groupId.Equals(x.GroupId))).ToList()
        End Sub

        ''' <summary>
        ''' Worktime models take their cost centre and cost unit from each time or its employment
        ''' (WorktimeCalculator), all other models from the employment's assignments (SettlementCalculator).
        ''' </summary>
        Private Sub SetCostcenterSources()
            ' As a sequence of the values to offer: an array would name the values to leave out.
            Dim values As IEnumerable(Of Kostenstellenquellen) = If(IsWorktimeModel(), {Kostenstellenquellen.Keine, Kostenstellenquellen.Einsatz, Kostenstellenquellen.Zeitdatensatz},
                                               {Kostenstellenquellen.Keine, Kostenstellenquellen.Zuordnungen})
            ' The names come from _enumNames, so without it every entry has Nothing as its name.
            CostcenterSources = NameValuePair(Of Kostenstellenquellen).CreateList(Function(x) _enumNames?.GetName(x), values)
        End Sub

        Private Sub SetCostUnitSources()
            ' Worktime models are offered the values from the time record and the employment, with
            ' and without business case. Other models are offered company and division.
            Dim values As IEnumerable(Of Kostenträgerquellen) = If(IsWorktimeModel(), {Kostenträgerquellen.Keine, Kostenträgerquellen.Zeitdatensatz, Kostenträgerquellen.ZeitdatensatzGeschäftsfall, Kostenträgerquellen.Einsatz, Kostenträgerquellen.Einsatzgeschäftsfall},
                                               {Kostenträgerquellen.Keine, Kostenträgerquellen.Firma, Kostenträgerquellen.Sparte})
            CostUnitSources = NameValuePair(Of Kostenträgerquellen).CreateList(Function(x) _enumNames?.GetName(x), values)
        End Sub

        Private Function IsWorktimeModel() As Boolean
            ' True only for Arbeitszeiten with a model selected.
            Return _selectedModel IsNot Nothing AndAlso _selectedModel.SourceType = AbrechnungsmodellDatenquellen.Arbeitszeiten
        End Function

        ''' <summary>
        ''' The items that belong to the selected model; none without a selected model.
        ''' </summary>
        Private Function GetModelItems(Of T)(items As IEnumerable(Of T), getModelId As Func(Of T, Guid)) As IEnumerable(Of T)
            ' With no model, or with items that are Nothing such as _allDefaultAssignments before
            ' a load, the result is an empty array.
            If _selectedModel Is Nothing OrElse items Is Nothing Then Return New T() {}
            Dim modelId = _selectedModel.SettlementModelUID
            ' ToList takes a snapshot, so items appended to the full list later do not appear in
            ' lists already built.
            Return items.Where(Function(x) getModelId(x) = modelId).ToList()
        End Function

#End Region

#Region "Loading and saving"

        ''' <summary>
        ''' Loads the surcharge groups, the money and booking accounts, then the models.
        ''' </summary>
        Public Async Function LoadDataAsync() As Task
            Try
                BusyOperations += 1
                ' The three loads run one after another on worker threads. Example: if the booking
                ' accounts fail, SurchargeGroups and MoneyAccounts keep their old values and the
                ' models are not reloaded.
                Dim groups = Await Task.Run(Function() _repository.SurchargeGroups.GetCurrentGroups().OrderBy(Function(x) x.Name).ToList())
                Dim loadedMoneyAccounts = Await Task.Run(Function() _repository.MoneyAccounts.GetMoneyAccounts(Nothing, _filterBusinesses, _filterDepartments, _userVisibility).OrderBy(Function(x) x.AccountNumber).ThenBy(Function(x) x.Name).ToList())
                _allAccounts = Await Task.Run(Function() _repository.BookingAccounts.GetAccounts(_filterCompanies, _userVisibility).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList())
                SurchargeGroups = groups
                MoneyAccounts = loadedMoneyAccounts
                ' Both money account pick lists get the same list instance.
                TargetMoneyAccounts = loadedMoneyAccounts
                ' A failure here is caught below and reported under LoadDataAsync's name.
                Await ReloadModelsAsync()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadDataAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Callers get the reload without an exception escaping. A failure is reported under this
        ''' method's name.
        ''' </summary>
        Private Async Function TryReloadModelsAsync() As Task
            Try
                Await ReloadModelsAsync()
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(TryReloadModelsAsync))
            End Try
        End Function

        ''' <summary>
        ''' Loads the models, with the deleted ones when ShowDeleted is on, and all they have
        ''' assigned; the model selected before stays selected if it is still listed.
        ''' </summary>
        Private Async Function ReloadModelsAsync() As Task
            ' The count is raised before the Try, and its Finally lowers it again on every path.
            BusyOperations += 1
            Try
                ' The selection is matched by id, not by reference, against the reloaded models.
                Dim selectedId = _selectedModel?.SettlementModelUID
                ' A local copy, so the worker thread reads the flag as it was when the reload
                ' started.
                Dim showDeleted = _showDeleted
                Dim models = Await Task.Run(Function() _repository.Models.GetAll(showDeleted).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.NameLong).ToList())
                ' The ids of exactly the listed models, deleted ones included when shown, key
                ' every load of assignments below.
                Dim ids = models.Select(Function(x) x.SettlementModelUID).ToList()
                ' The loads run one after another. If one fails, the exception leaves before the
                ' models are replaced, while the lists loaded before it already hold new data.
                _modelAbsenceTypes = Await Task.Run(Function() _repository.AbsenceTypeAssignments.GetModelAbsenceTypeAssignments(ids).ToList())
                _allDefaultAssignments = Await Task.Run(Function() _repository.DefaultAssignments.GetModelAssignments(ids).ToList())
                _allTypeAssignments = Await Task.Run(Function() _repository.TypeAssignments.GetModelAssignments(ids))
                _allSourceTypes = Await Task.Run(Function() _repository.SourceTypes.GetModelAssignments(ids))
                _allCalculations = Await _repository.EndValueCalculations.GetCalculationsAsync(ids)
                _allExportOptions = (Await _repository.ExportOptions.GetExportOptionsAsync(ids)).ToList()
                _allWageElements = Await _repository.ModelWageElementAssignments.GetAssignmentsAsync(ids)

                ' While this is False, the setters that bindings call with the new model's values
                ' register nothing.
                _changesOk = False
                Try
                    SettlementModels = New ObservableCollection(Of SettlementModel)(models)
                    ' The lists of the selected model are built again even when it is the same one.
                    _selectedModel = Nothing
                    ' Example: if the previously selected model is still listed, it is selected
                    ' again. If it is gone or none was selected, the first model is selected, and
                    ' an empty list selects Nothing.
                    SelectedModel = If(models.FirstOrDefault(Function(x) x.SettlementModelUID.Equals(selectedId)), models.FirstOrDefault())
                Finally
                    ' Restored even when the selection throws, so later edits are not ignored.
                    _changesOk = True
                End Try
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Saves every change of the unit of work; edits are ignored while it saves.
        ''' </summary>
        Public Async Function SaveChangesAsync() As Task
            ' Without changes, nothing is saved and the busy count is left alone.
            If Not HasChanges Then Return
            _changesOk = False
            BusyOperations += 1
            Try
                ' The unit of work writes every registered addition and change on a worker thread.
                Await Task.Run(Sub() _repository.SaveChanges())
                ' Cleared only on success. After a failure HasChanges stays True, so a later call
                ' tries again.
                HasChanges = False
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
            Finally
                BusyOperations -= 1
                ' Re-enabled after the save whether it succeeded or failed.
                _changesOk = True
            End Try
        End Function

#End Region

    End Class
End Namespace
