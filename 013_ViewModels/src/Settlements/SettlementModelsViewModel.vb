Imports DevExpress.Mvvm
Imports Models
Imports Models.Assignment
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Settlements
Imports ViewModels.ValidationRules
Imports Redo = ViewModels.UndoRedo.RedoCommand(Of Models.Settlements.SettlementModel)
Imports Undo = ViewModels.UndoRedo.UndoCommand(Of Models.Settlements.SettlementModel)
Imports MoneyAccount = Models.Assignment.MoneyAccount
Imports ViewModels.UndoRedo
Imports ViewModels.DesktopServices
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing

Namespace Settlements
Partial Public Class SettlementModelsViewModel
    Inherits ViewModelBase


#Region "Factor Sources"

    ''' <summary>
    ''' Sets the factor sources depending on the model's SourceType
    ''' </summary>
    ''' <param name="sourceType"></param>
    Private Sub SetFactorSources(sourceType As AbrechnungsmodellDatenquellen)
        ' Festwert and Funktionalerwert are offered for every data source. Any data source not
        ' handled below gets only these two.
        Dim validValues As New HashSet(Of AbrechnungsmodellFaktorquellen) From {
            AbrechnungsmodellFaktorquellen.Festwert,
            AbrechnungsmodellFaktorquellen.Funktionalerwert
        }

        Select Case sourceType

            Case AbrechnungsmodellDatenquellen.Abwesenheiten
                ' MitarbeiterWert is offered only when the data source is Abwesenheiten.
                validValues.Add(AbrechnungsmodellFaktorquellen.MitarbeiterWert)

        End Select

        ' The filter keeps the order of _allFactorSources. Unlike the other lists, the field is
        ' set directly, so no current selection is read back and restored here.
        _factorSources = _allFactorSources.Where(Function(x) validValues.Contains(x.Value)).ToList
        OnPropertyChanged(NameOf(FactorSources))
    End Sub

#End Region

#Region "MoneyAccounts"

    ''' <summary>
    ''' Money accounts offered for the selected model. Replacing the list keeps MoneyAccountId and
    ''' the pending-changes flag as they were.
    ''' </summary>
    Public Property MoneyAccounts As IEnumerable(Of MoneyAccount)
        Get
            Return _moneyAccounts
        End Get
        Set(ByVal Value As IEnumerable(Of MoneyAccount))
            ' The selected id and the HasChanges flag are captured before the list is swapped and
            ' written back afterwards. A list reload therefore keeps the current choice and never
            ' by itself leaves the screen marked as changed, even if writing the id back goes
            ' through OnModelChanged.
            If Not Equals(_moneyAccounts, Value) Then
                Dim id = MoneyAccountId
                Dim changes = HasChanges
                _moneyAccounts = Value
                OnPropertyChanged(NameOf(MoneyAccounts))
                MoneyAccountId = id
                ' HasChanges is restored last on purpose. It must come after the id is reassigned,
                ' because that reassignment can mark the model as changed.
                HasChanges = changes
            End If
        End Set
    End Property

    ''' <summary>
    ''' Target accounts for the export. Replacing the list keeps ExportMoneyAccountId and
    ''' HasChanges.
    ''' </summary>
    Public Property TargetMoneyAccounts As IEnumerable(Of MoneyAccount)
        Get
            Return _targetMoneyAccounts
        End Get
        Set(ByVal Value As IEnumerable(Of MoneyAccount))
            If Not Equals(_targetMoneyAccounts, Value) Then
                Dim id = ExportMoneyAccountId
                Dim changes = HasChanges
                _targetMoneyAccounts = Value
                OnPropertyChanged(NameOf(TargetMoneyAccounts))
                ExportMoneyAccountId = id
                HasChanges = changes
            End If
        End Set
    End Property
#End Region

#Region "Surchargegroups"

    ''' <summary>
    ''' Surcharge groups to choose from. Replacing the list keeps SurchargeGroupId and HasChanges.
    ''' </summary>
    Public Property SurchargeGroups As IList(Of SurchargeGroup)
        Get
            Return _surchargeGroups
        End Get
        Set(ByVal Value As IList(Of SurchargeGroup))
            If Not Equals(_surchargeGroups, Value) Then
                Dim id = SurchargeGroupId
                Dim changes = HasChanges
                _surchargeGroups = Value
                OnPropertyChanged(NameOf(SurchargeGroups))
                SurchargeGroupId = id
                HasChanges = changes
            End If
        End Set
    End Property

#End Region

#Region "Calculations"

    ''' <summary>
    ''' These lists have no setter. Any selection bound to them is not restored by this class.
    ''' </summary>
    Public ReadOnly Property CalculationOperators As IList(Of NameValuePair(Of HumanResourcesEnums.Settlements.CalculationOperators))
        Get
            Return _CalculationOperators
        End Get
    End Property

    Public ReadOnly Property CalculationValueTypes As IList(Of NameValuePair(Of HumanResourcesEnums.Settlements.CalculationValueTypes))
        Get
            Return _CalculationValueTypes
        End Get
    End Property

#End Region

#Region "Static lists"

    ''' <summary>
    ''' These fixed choice lists are exposed read-only, and the selected model does not affect them.
    ''' </summary>
    Public ReadOnly Property DataSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellDatenquellen))
        Get
            Return _DataSources
        End Get
    End Property

    Public ReadOnly Property DurationOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Get
            Return _DurationOptions
        End Get
    End Property

    Public ReadOnly Property OvertimeSources As IEnumerable(Of NameValuePair(Of MehrarbeitsVergleiche))
        Get
            Return _OvertimeSources
        End Get
    End Property

    Public ReadOnly Property TimeEndedOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Get
            Return _TimeEndedOptions
        End Get
    End Property
    Public ReadOnly Property Targets As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.Settlements.ModelTargets))
        Get
            Return _Targets
        End Get
    End Property


    Public ReadOnly Property TargetBookingDates As IEnumerable(Of NameValuePair(Of HumanResourcesEnums.Settlements.ModelBookingDate))
        Get
            Return _TargetBookingDates
        End Get
    End Property

    Public ReadOnly Property TimeStartedOptions As IEnumerable(Of NameValuePair(Of ZeitVergleichsOptionen))
        Get
            Return _TimeStartedOptions
        End Get
    End Property

    Public ReadOnly Property ValueNegationOptions As IEnumerable(Of NameValuePair(Of WerteUmkehren))
        Get
            Return _ValueNegationOptions
        End Get
    End Property

    ''' <summary>
    ''' This list is narrowed by the selected model's data source through SetValueSources.
    ''' </summary>
    Public Property ValueSources As IEnumerable(Of NameValuePair(Of AbrechnungsmodellWerteTypen))
        Get
            Return _valueSources
        End Get
        Private Set(ByVal Value As IEnumerable(Of NameValuePair(Of AbrechnungsmodellWerteTypen)))
            ' The private setter follows the same reload rule as the account lists. ValueSource
            ' and HasChanges survive the swap.
            If Not Equals(_valueSources, Value) Then
                Dim id = ValueSource
                Dim changes = HasChanges
                _valueSources = Value
                OnPropertyChanged(NameOf(ValueSources))
                ValueSource = id
                HasChanges = changes
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the available value sources depending on the model's SourceType
    ''' </summary>
    Private Sub SetValueSources()
        ' With no model selected, the whole unfiltered list is shown.
        If _selectedModel Is Nothing Then
            ValueSources = _allValueSources
        Else
            Dim validTypes = GetAbrechnungsmodellWerteTypen(_selectedModel.SourceType)
            ValueSources = _allValueSources.Where(Function(x) validTypes.Contains(x.Value)).ToList
        End If
    End Sub

    ''' <summary>
    ''' This maps each data source to the value types it allows. A data source with no Case here
    ''' returns an empty set, so the filtered ValueSources list would be empty. For example,
    ''' Verdienst gives {EinfacherWert, Durchschnitt} and Kosten gives {Zähler}.
    ''' </summary>
    Public Shared Function GetAbrechnungsmodellWerteTypen(sourceType As AbrechnungsmodellDatenquellen) As HashSet(Of AbrechnungsmodellWerteTypen)
        Dim validValues As New HashSet(Of AbrechnungsmodellWerteTypen)
        Select Case sourceType

            Case AbrechnungsmodellDatenquellen.AnwesenheitsZeit
                validValues.Add(AbrechnungsmodellWerteTypen.EinfacherWert)
                validValues.Add(AbrechnungsmodellWerteTypen.Summe)
                validValues.Add(AbrechnungsmodellWerteTypen.Durchschnitt)

            ' These three data sources allow only Funktion.
            Case AbrechnungsmodellDatenquellen.Zeitkonten,
                AbrechnungsmodellDatenquellen.Mehrarbeit,
                AbrechnungsmodellDatenquellen.Zuschläge

                validValues.Add(AbrechnungsmodellWerteTypen.Funktion)

            Case AbrechnungsmodellDatenquellen.Verdienst
                validValues.Add(AbrechnungsmodellWerteTypen.EinfacherWert)
                validValues.Add(AbrechnungsmodellWerteTypen.Durchschnitt)

            Case AbrechnungsmodellDatenquellen.Kosten
                validValues.Add(AbrechnungsmodellWerteTypen.Zähler)

            ' Abwesenheiten allows Funktion and also UTageAbwesenheit.
            Case AbrechnungsmodellDatenquellen.Abwesenheiten
                validValues.Add(AbrechnungsmodellWerteTypen.Funktion)
                validValues.Add(AbrechnungsmodellWerteTypen.UTageAbwesenheit)

            Case AbrechnungsmodellDatenquellen.Frei
                validValues.Add(AbrechnungsmodellWerteTypen.Funktion)
        End Select
        Return validValues
    End Function

#End Region

#Region "Cost centers and cost units"

    ''' <summary>
    ''' Cost center sources. Replacing the list keeps CostcenterSelection and HasChanges.
    ''' </summary>
    Public Property CostcenterSources As IList(Of NameValuePair(Of Kostenstellenquellen))
        Get
            Return _costcenterSources
        End Get
        Set(ByVal Value As IList(Of NameValuePair(Of Kostenstellenquellen)))
            If Not Equals(_costcenterSources, Value) Then
                Dim id = CostcenterSelection
                Dim changes = HasChanges
                _costcenterSources = Value
                OnPropertyChanged(NameOf(CostcenterSources))
                CostcenterSelection = id
                HasChanges = changes
            End If
        End Set
    End Property

    ''' <summary>
    ''' Cost unit sources. Replacing the list keeps CostUnitSelection and HasChanges.
    ''' </summary>
    Public Property CostUnitSources As IList(Of NameValuePair(Of Kostenträgerquellen))
        Get
            Return _costUnitSources
        End Get
        Set(ByVal Value As IList(Of NameValuePair(Of Kostenträgerquellen)))
            If Not Equals(_costUnitSources, Value) Then
                Dim id = CostUnitSelection
                Dim changes = HasChanges
                _costUnitSources = Value
                OnPropertyChanged(NameOf(CostUnitSources))
                CostUnitSelection = id
                HasChanges = changes
            End If
        End Set
    End Property

#End Region

#Region "Settlement models"

    Public Property ShowDeleted As Boolean
        Get
            Return _showDeleted
        End Get
        Set(Value As Boolean)
            ' Setting the same value again does not trigger a reload.
            If _showDeleted = Value Then Exit Property
            _showDeleted = Value
            OnPropertyChanged(NameOf(ShowDeleted))
            ' A property setter cannot await, so the reload is started here without Await.
            TryReloadModelsAsync()
        End Set
    End Property

    Public Property SelectedModel As SettlementModel
        Get
            Return _selectedModel
        End Get
        Set(Value As SettlementModel)
            ' Selecting the model that is already selected does nothing, so the lists are not
            ' rebuilt.
            If Equals(_selectedModel, Value) Then Exit Property
            ' The field must be assigned before anything else below. The events and the Set*
            ' helpers all read _selectedModel, and the list setters restore their selection from
            ' it.
            _selectedModel = Value
            OnPropertyChanged(NameOf(SelectedModel))
            SendPropertyChangedEvents(Value)
            SetModelAbsences()
            SetDefaultAssignments()
            SetTypeAssignments()
            SetAccounts()
            SetValueSources()
            SetCostcenterSources()
            SetCostUnitSources()
            SetCalculations()
            SetSourceTypes()
            ' With no model selected, the factor list is filtered as for AnwesenheitsZeit. That
            ' leaves only Festwert and Funktionalerwert.
            SetFactorSources(If(Value?.SourceType, AbrechnungsmodellDatenquellen.AnwesenheitsZeit))
            SetExportOptions(Value)
            SetWageElements(Value)
        End Set
    End Property

    ''' <summary>
    ''' Raises the property changed events of all properties bound to the selected model
    ''' </summary>
    ''' <param name="value">A new Model which is selected within the UI</param>
    Private Sub SendPropertyChangedEvents(value As SettlementModel)

        OnPropertyChanged(NameOf(ModelName))
        OnPropertyChanged(NameOf(ModelShortName))
        OnPropertyChanged(NameOf(ModelColor))
        OnPropertyChanged(NameOf(ModelSortId))
        OnPropertyChanged(NameOf(SurchargeGroupId))
        OnPropertyChanged(NameOf(UseMondays))
        OnPropertyChanged(NameOf(UseTuesdays))
        OnPropertyChanged(NameOf(UseWednesdays))
        OnPropertyChanged(NameOf(UseThursdays))
        OnPropertyChanged(NameOf(UseFridays))
        OnPropertyChanged(NameOf(UseSaturdays))
        OnPropertyChanged(NameOf(UseSundays))
        OnPropertyChanged(NameOf(UseHolidays1))
        OnPropertyChanged(NameOf(UseHolidays2))
        OnPropertyChanged(NameOf(UseDaysBeforeHolidays))
        OnPropertyChanged(NameOf(UseDaysBeforeHolidays2))
        OnPropertyChanged(NameOf(UseOnlyIfStartedOnPreviousDay))
        OnPropertyChanged(NameOf(DontUseIfStartedOnPreviousDay))
        OnPropertyChanged(NameOf(WageTypeKey))
        OnPropertyChanged(NameOf(WageTypeName))
        OnPropertyChanged(NameOf(DisplayGroupName))
        OnPropertyChanged(NameOf(DependencyGroupPriority))
        OnPropertyChanged(NameOf(IntervalStart))
        OnPropertyChanged(NameOf(IntervalEnd))
        OnPropertyChanged(NameOf(IsIntervalEndOnNextDay))
        OnPropertyChanged(NameOf(ValueSource))
        OnPropertyChanged(NameOf(ValueFactor))
        OnPropertyChanged(NameOf(DataSource))
        OnPropertyChanged(NameOf(MinimumWorktime))
        OnPropertyChanged(NameOf(ModelPrintGroup))
        OnPropertyChanged(NameOf(ModelPrintSort))
        OnPropertyChanged(NameOf(MinimumTimeInInterval))
        OnPropertyChanged(NameOf(OvertimeSource))
        OnPropertyChanged(NameOf(ReduceByBreaks))
        OnPropertyChanged(NameOf(ReduceByInlcudedOvertime))
        OnPropertyChanged(NameOf(SummaryThresholdMaximum))
        OnPropertyChanged(NameOf(SummaryThresholdMinimum))
        OnPropertyChanged(NameOf(TimesStarted))
        OnPropertyChanged(NameOf(TimesStartedOption))
        OnPropertyChanged(NameOf(TimesEnded))
        OnPropertyChanged(NameOf(TimesEndedOption))
        OnPropertyChanged(NameOf(DurationOption))
        OnPropertyChanged(NameOf(AccountCategoryId))
        OnPropertyChanged(NameOf(AccountGroupId))
        OnPropertyChanged(NameOf(MoneyAccountId))
        OnPropertyChanged(NameOf(UseBookingAccountsFilter))
        OnPropertyChanged(NameOf(ModelFactorSource))
        OnPropertyChanged(NameOf(UseSummaryThresholdMaximum))
        OnPropertyChanged(NameOf(UseSummaryThresholdMinimum))
        OnPropertyChanged(NameOf(CostcenterSelection))
        OnPropertyChanged(NameOf(CostUnitSelection))
        OnPropertyChanged(NameOf(SourceFrom))
        OnPropertyChanged(NameOf(SourceUntil))
        OnPropertyChanged(NameOf(NegateValues))

        IsModelSelected = (value IsNot Nothing)
        ' A fixed factor value is assumed either when the factor source is Festwert or when the
        ' data source is Zeitkonten, whatever the factor source is.
        IsFactorSourceFixedValue = (value IsNot Nothing AndAlso (value.FactorSource = AbrechnungsmodellFaktorquellen.Festwert OrElse value.SourceType = AbrechnungsmodellDatenquellen.Zeitkonten))
        ' Absence types can be added only for data sources in _absenceDataSources.
        CanAddAbsenceTypes = (value IsNot Nothing AndAlso _absenceDataSources.Contains(value.SourceType))
        ' The time window counts as in use unless it is the full default day, 00:00:00 to 23:59:59
        ' with the next-day flag off. For example, 06:00 to 22:00 gives True, and 00:00:00 to
        ' 23:59:59 with the next-day flag off gives False. The field is written directly and the
        ' event is raised by hand on the next line.
        _useTimeInterval = (_selectedModel IsNot Nothing AndAlso (_selectedModel.IntervalStart <> New TimeSpan(0, 0, 0) OrElse _selectedModel.IntervalEnd <> New TimeSpan(23, 59, 59) OrElse _selectedModel.IsEndtimeOfFollowDay))
        OnPropertyChanged(NameOf(UseTimeInterval))


        ' These flags depend on the selection and must be raised again after every selection
        ' change.
        OnPropertyChanged(NameOf(CanAddDefaultAssigmment))
        OnPropertyChanged(NameOf(CanAddTypeAssignments))
        OnPropertyChanged(NameOf(CanAddWageElementAssignments))


    End Sub

    ''' <summary>
    ''' Filters existing assigned absence types by their SettlementModelUID
    ''' </summary>
    Private Sub SetModelAbsences()
        ' With no model, an empty collection is set instead of Nothing, so bound grids still have
        ' a list.
        If _selectedModel Is Nothing Then
            AbsenceTypes = New ObservableCollection(Of AbsenceTypeAssignment)
        Else
            ' Only assignments whose ModelUID matches the selected model are copied into a new
            ' collection. Adding to or removing from AbsenceTypes does not change
            ' _modelAbsenceTypes.
            Dim types = _modelAbsenceTypes.Where(Function(x) x.ModelUID = _selectedModel.SettlementModelUID)
            AbsenceTypes = New ObservableCollection(Of AbsenceTypeAssignment)(types)
        End If
    End Sub

    ''' <summary>
    ''' Filters existing assigned default accounts by their SettlementModelUID
    ''' </summary>
    Private Sub SetDefaultAssignments()
        ' This also covers the case where default assignments are not loaded yet. An empty
        ' collection is set either way.
        If _selectedModel Is Nothing OrElse _allDefaultAssignments Is Nothing Then
            DefaultAssignments = New ObservableCollection(Of ModelDefaultAssignment)
        Else
            ' Items are matched on ModelUID and copied into a new collection, as with the absence
            ' types.
            Dim assignments = _allDefaultAssignments.Where(Function(x) x.ModelUID = _selectedModel.SettlementModelUID)
            DefaultAssignments = New ObservableCollection(Of ModelDefaultAssignment)(assignments)
        End If
    End Sub

    ''' <summary>
    ''' Sets or returns the selected model accountId
    ''' </summary>
    ''' <value>The models' account id or Guid.Empty</value>
    ''' <returns>The models' accountId, Guid.Empty if model is null</returns>
    Public Property AccountCategoryId As Guid
        Get
            ' Without a model, or with a null id, this returns Guid.Empty.
            Return If(_selectedModel?.AccountCategoryId, Guid.Empty)
        End Get
        Set(value As Guid)
            Dim nullableGuid = GetNullableGuid(value)
            ' The incoming value is converted with GetNullableGuid before the comparison, so it is
            ' compared in the same form as it is stored. The getter reports a null id as
            ' Guid.Empty.
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.AccountCategoryId, nullableGuid) Then
                _selectedModel.AccountCategoryId = nullableGuid
                OnModelChanged(NameOf(AccountCategoryId))
                ' SetAccounts runs only when a new category was actually stored. It does not run
                ' when the setter was ignored.
                SetAccounts()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model accountId
    ''' </summary>
    ''' <value>The models' account id or Guid.Empty</value>
    ''' <returns>The models' accountId, Guid.Empty if model is null.</returns>
    Public Property AccountGroupId As Guid
        Get
            Return If(_selectedModel?.AccountGroupId, Guid.Empty)
        End Get
        Set(value As Guid)
            Dim nullableGuid = GetNullableGuid(value)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.AccountGroupId, nullableGuid) Then
                _selectedModel.AccountGroupId = nullableGuid
                OnModelChanged(NameOf(AccountGroupId))
                ' SetAccounts runs only when a new account group was actually stored.
                SetAccounts()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model LongName
    ''' </summary>
    ''' <value>The models' LongName or null if model is null</value>
    ''' <returns>The models' LongName or null if model is null</returns>
    Public Property ModelName As String
        Get
            Return _selectedModel?.NameLong
        End Get
        Set(value As String)
            ' String.Equals treats Nothing and "" as different. Clearing a null name to an empty
            ' text is therefore stored as a change.
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso Not String.Equals(_selectedModel.NameLong, value) Then
                _selectedModel.NameLong = value
                OnModelChanged(NameOf(ModelName))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model ShortName
    ''' </summary>
    ''' <value>The models' ShortName or null if model is null</value>
    ''' <returns>The models' ShortName or null if model is null</returns>
    Public Property ModelShortName As String
        Get
            Return _selectedModel?.NameShort
        End Get

        Set(value As String)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso Not String.Equals(_selectedModel.NameShort, value) Then
                _selectedModel.NameShort = value
                OnModelChanged(NameOf(ModelShortName))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model ModelColor
    ''' </summary>
    ''' <value>The models' ModelColor as a Color or white if model is null</value>
    ''' <returns>The models' ModelColor as a Color or white if model is null</returns>
    Public Property ModelColor As Color
        Get
            ' Without a model, the getter returns white, so a color control always has a value.
            If _selectedModel Is Nothing Then Return Color.White
            Return Color.FromArgb(_selectedModel.Color)
        End Get
        Set(value As Color)
            ' The color is stored as a packed ARGB integer, and equality is checked on that
            ' integer. Two Color values with the same ARGB therefore count as equal. For example,
            ' Color.White converts to -1.
            Dim intColor = value.ToArgb
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Color <> intColor Then
                _selectedModel.Color = intColor
                OnModelChanged(NameOf(ModelColor))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model ModelSortId
    ''' </summary>
    ''' <value>The models' ModelSortId or 0 if model is null</value>
    ''' <returns>The models' ModelSortId or 0 if model is null</returns>
    Public Property ModelSortId As Integer
        Get
            Return If(_selectedModel?.SortId, 0)
        End Get
        Set(value As Integer)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SortId <> value Then
                _selectedModel.SortId = value
                OnModelChanged(NameOf(ModelSortId))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model NotIfStartBefore
    ''' </summary>
    ''' <value>The models' NotIfStartBefore or false if model is null</value>
    ''' <returns>The models' NotIfStartBefore or false if model is null</returns>
    Public Property DontUseIfStartedOnPreviousDay As Boolean
        Get
            ' This and UseOnlyIfStartedOnPreviousDay are separate fields, and neither setter
            ' changes the other.
            Return If(_selectedModel?.NotIfStartBefore, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.NotIfStartBefore <> value Then
                _selectedModel.NotIfStartBefore = value
                OnModelChanged(NameOf(DontUseIfStartedOnPreviousDay))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model TimesDurationOption
    ''' </summary>
    ''' <value>The models' TimesDurationOption or ZeitVergleichsOptionen.Nichtpruefen if model is null</value>
    ''' <returns>The models' TimesDurationOption or ZeitVergleichsOptionen.Nichtpruefen if model is null</returns>
    Public Property DurationOption As ZeitVergleichsOptionen
        Get
            ' Without a model, this reports Nichtpruefen.
            Return If(_selectedModel?.TimesDurationOption, ZeitVergleichsOptionen.Nichtpruefen)
        End Get
        Set(value As ZeitVergleichsOptionen)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.TimesDurationOption <> value Then
                _selectedModel.TimesDurationOption = value
                OnModelChanged(NameOf(DurationOption))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model WageTypKey
    ''' </summary>
    ''' <value>The models' WageTypKey or 0 if model is null</value>
    ''' <returns>The models' WageTypKey or 0 if model is null</returns>
    Public Property WageTypeKey As Integer
        Get
            Return If(_selectedModel?.WageTypKey, 0)
        End Get
        Set(value As Integer)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.WageTypKey <> value Then
                _selectedModel.WageTypKey = value
                OnModelChanged(NameOf(WageTypeKey))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model WageTypName
    ''' </summary>
    ''' <value>The models' WageTypName or null if model is null</value>
    ''' <returns>The models' WageTypName or null if model is null</returns>
    Public Property WageTypeName As String
        Get
            Return _selectedModel?.WageTypName
        End Get
        Set(value As String)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso Not String.Equals(_selectedModel.WageTypName, value) Then
                _selectedModel.WageTypName = value
                OnModelChanged(NameOf(WageTypeName))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model DisplayGroup
    ''' </summary>
    ''' <value>The models' DisplayGroup or null if model is null</value>
    ''' <returns>The models' DisplayGroup or null if model is null</returns>
    Public Property DisplayGroupName As String
        Get
            Return _selectedModel?.DisplayGroup
        End Get
        Set(value As String)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso Not String.Equals(_selectedModel.DisplayGroup, value) Then
                _selectedModel.DisplayGroup = value
                OnModelChanged(NameOf(DisplayGroupName))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model DependencyPrio
    ''' </summary>
    ''' <value>The models' DependencyPrio or 0 if model is null</value>
    ''' <returns>The models' DependencyPrio or 0 if model is null</returns>
    Public Property DependencyGroupPriority As Integer
        Get
            Return If(_selectedModel?.DependencyPrio, 0)
        End Get
        Set(value As Integer)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.DependencyPrio <> value Then
                _selectedModel.DependencyPrio = value
                OnModelChanged(NameOf(DependencyGroupPriority))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model IntervalStart
    ''' </summary>
    ''' <value>The models' IntervalStart on today's date or today's date if model is null</value>
    ''' <returns>The models' IntervalStart on today's date or today's date if model is null</returns>
    Public Property IntervalStart As Date
        Get
            ' Only a time of day is stored. The getter places it on today's date, and the setter
            ' drops the date part. For example, picking 22:30 on any date stores 22:30:00.
            Return If(_selectedModel Is Nothing, Date.Now.Date, Date.Now.Date.Add(_selectedModel.IntervalStart))
        End Get
        Set(value As Date)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.IntervalStart <> value.TimeOfDay Then
                _selectedModel.IntervalStart = value.TimeOfDay
                OnModelChanged(NameOf(IntervalStart))
                ' When the start moves past the end, the end is moved to the next day. For
                ' example, start 22:00 with end 06:00 sets the flag. The flag is never cleared
                ' here, so making the window valid again leaves it set.
                If IntervalStart > IntervalEnd Then IsIntervalEndOnNextDay = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model IntervalEnd
    ''' </summary>
    ''' <value>The models' IntervalEnd on today's date or today's date if model is null</value>
    ''' <returns>The models' IntervalEnd on today's date or today's date if model is null</returns>
    Public Property IntervalEnd As Date
        Get
            Return If(_selectedModel Is Nothing, Date.Now.Date, Date.Now.Date.Add(_selectedModel.IntervalEnd))
        End Get
        Set(value As Date)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.IntervalEnd <> value.TimeOfDay Then
                _selectedModel.IntervalEnd = value.TimeOfDay
                OnModelChanged(NameOf(IntervalEnd))


                ' The same check applies when the end changes. Both getters add the time to
                ' today's date, so only the times of day are compared.
                If IntervalStart > IntervalEnd Then IsIntervalEndOnNextDay = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model IsEndtimeOfFollowDay
    ''' </summary>
    ''' <value>The models' IsEndtimeOfFollowDay or false if model is null</value>
    ''' <returns>The models' IsEndtimeOfFollowDay or false if model is null</returns>
    Public Property IsIntervalEndOnNextDay As Boolean
        Get
            ' Without a model, this returns False. The interval setters above can also set this
            ' flag to True.
            Return If(_selectedModel?.IsEndtimeOfFollowDay, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.IsEndtimeOfFollowDay <> value Then
                _selectedModel.IsEndtimeOfFollowDay = value
                OnModelChanged(NameOf(IsIntervalEndOnNextDay))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected MoneyAccountId
    ''' </summary>
    ''' <value>The models' MoneyAccountId or Guid.Empty</value>
    ''' <returns>The models' MoneyAccountId or Guid.Empty if model is null</returns>
    Public Property MoneyAccountId As Guid
        Get
            ' A null money account id is reported as Guid.Empty. Setting Guid.Empty goes through
            ' GetNullableGuid before it is stored.
            Return If(_selectedModel?.MoneyAccountId, Guid.Empty)
        End Get
        Set(value As Guid)
            Dim nullableGuid = GetNullableGuid(value)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.MoneyAccountId, nullableGuid) Then
                _selectedModel.MoneyAccountId = nullableGuid
                OnModelChanged(NameOf(MoneyAccountId))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model NegateValues
    ''' </summary>
    ''' <value>The models' NegateValues or 0 if model is null</value>
    ''' <returns>The models' NegateValues or 0 if model is null</returns>
    Public Property NegateValues As WerteUmkehren
        Get
            ' Nothing for an enum gives its zero value, which matches the documented default of 0.
            If _selectedModel Is Nothing Then Return Nothing
            Return _selectedModel.NegateValues
        End Get
        Set(value As WerteUmkehren)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.NegateValues <> value Then
                _selectedModel.NegateValues = value
                OnModelChanged(NameOf(NegateValues))
            End If
        End Set
    End Property

    Public Property SourceFrom As Integer
        Get
            Return If(_selectedModel?.SourceFrom, 0)
        End Get
        Set(value As Integer)
            ' A change here goes to OnModelChanged like the other fields, and it needs a
            ' selected model and _changesOk.
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SourceFrom <> value Then
                _selectedModel.SourceFrom = value
                OnModelChanged(NameOf(SourceFrom))
            End If
        End Set
    End Property


    Public Property SourceUntil As Integer
        Get
            Return If(_selectedModel?.SourceUntil, 0)
        End Get
        Set(value As Integer)
            ' This is the same condition as SourceFrom, applied to the upper source bound.
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.SourceUntil <> value Then
                _selectedModel.SourceUntil = value
                OnModelChanged(NameOf(SourceUntil))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model SurchargeGroupId
    ''' </summary>
    ''' <value>The models' SurchargeGroupId or Guid.Empty if model is null</value>
    ''' <returns>The models' SurchargeGroupId or Guid.Empty if model is null</returns>
    Public Property SurchargeGroupId As Guid
        Get
            ' A null surcharge group id is reported as Guid.Empty.
            Return If(_selectedModel?.SurchargeGroupId, Guid.Empty)
        End Get
        Set(value As Guid)
            Dim nullableGuid = GetNullableGuid(value)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso IsDifferent(_selectedModel.SurchargeGroupId, nullableGuid) Then
                _selectedModel.SurchargeGroupId = nullableGuid
                OnModelChanged(NameOf(SurchargeGroupId))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Mo
    ''' </summary>
    ''' <value>The models' Mo or false if model is null</value>
    ''' <returns>The models' Mo or false if model is null</returns>
    Public Property UseMondays As Boolean
        Get
            Return If(_selectedModel?.Mo, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Mo <> value Then
                _selectedModel.Mo = value
                OnModelChanged(NameOf(UseMondays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Tu
    ''' </summary>
    ''' <value>The models' Tu or false if model is null</value>
    ''' <returns>The models' Tu or false if model is null</returns>
    Public Property UseTuesdays As Boolean
        Get
            Return If(_selectedModel?.Tu, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Tu <> value Then
                _selectedModel.Tu = value
                OnModelChanged(NameOf(UseTuesdays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model We
    ''' </summary>
    ''' <value>The models' We or false if model is null</value>
    ''' <returns>The models' We or false if model is null</returns>
    Public Property UseWednesdays As Boolean
        Get
            Return If(_selectedModel?.We, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.We <> value Then
                _selectedModel.We = value
                OnModelChanged(NameOf(UseWednesdays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Th
    ''' </summary>
    ''' <value>The models' Th or false if model is null</value>
    ''' <returns>The models' Th or false if model is null</returns>
    Public Property UseThursdays As Boolean
        Get
            Return If(_selectedModel?.Th, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Th <> value Then
                _selectedModel.Th = value
                OnModelChanged(NameOf(UseThursdays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Fr
    ''' </summary>
    ''' <value>The models' Fr or false if model is null</value>
    ''' <returns>The models' Fr or false if model is null</returns>
    Public Property UseFridays As Boolean
        Get
            Return If(_selectedModel?.Fr, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Fr <> value Then
                _selectedModel.Fr = value
                OnModelChanged(NameOf(UseFridays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Sa
    ''' </summary>
    ''' <value>The models' Sa or false if model is null</value>
    ''' <returns>The models' Sa or false if model is null</returns>
    Public Property UseSaturdays As Boolean
        Get
            Return If(_selectedModel?.Sa, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Sa <> value Then
                _selectedModel.Sa = value
                OnModelChanged(NameOf(UseSaturdays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Su
    ''' </summary>
    ''' <value>The models' Su or false if model is null</value>
    ''' <returns>The models' Su or false if model is null</returns>
    Public Property UseSundays As Boolean
        Get
            Return If(_selectedModel?.Su, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Su <> value Then
                _selectedModel.Su = value
                OnModelChanged(NameOf(UseSundays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model FT1
    ''' </summary>
    ''' <value>The models' FT1 or false if model is null</value>
    ''' <returns>The models' FT1 or false if model is null</returns>
    Public Property UseHolidays1 As Boolean
        Get
            Return If(_selectedModel?.FT1, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.FT1 <> value Then
                _selectedModel.FT1 = value
                OnModelChanged(NameOf(UseHolidays1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model FT2
    ''' </summary>
    ''' <value>The models' FT2 or false if model is null</value>
    ''' <returns>The models' FT2 or false if model is null</returns>
    Public Property UseHolidays2 As Boolean
        Get
            Return If(_selectedModel?.FT2, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.FT2 <> value Then
                _selectedModel.FT2 = value
                OnModelChanged(NameOf(UseHolidays2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model DayBeforeHolidays
    ''' </summary>
    ''' <value>The models' DayBeforeHolidays or false if model is null</value>
    ''' <returns>The models' DayBeforeHolidays or false if model is null</returns>
    Public Property UseDaysBeforeHolidays As Boolean
        Get
            Return If(_selectedModel?.DayBeforeHolidays, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.DayBeforeHolidays <> value Then
                _selectedModel.DayBeforeHolidays = value
                OnModelChanged(NameOf(UseDaysBeforeHolidays))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model DayBeforeSpecialHolidays
    ''' </summary>
    ''' <value>The models' DayBeforeSpecialHolidays or false if model is null</value>
    ''' <returns>The models' DayBeforeSpecialHolidays or false if model is null</returns>
    Public Property UseDaysBeforeHolidays2 As Boolean
        Get
            Return If(_selectedModel?.DayBeforeSpecialHolidays, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.DayBeforeSpecialHolidays <> value Then
                _selectedModel.DayBeforeSpecialHolidays = value
                OnModelChanged(NameOf(UseDaysBeforeHolidays2))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns the selected model UseAccountsFilter
    ''' </summary>
    ''' <value>The models' UseAccountsFilter or false if model is null</value>
    ''' <returns>The models' UseAccountsFilter or false if model is null</returns>
    Public Property UseBookingAccountsFilter As Boolean
        Get
            Return If(_selectedModel?.UseAccountsFilter, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.UseAccountsFilter <> value Then
                _selectedModel.UseAccountsFilter = value
                OnModelChanged(NameOf(UseBookingAccountsFilter))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model OnlyIfStartedAtDayBefore
    ''' </summary>
    ''' <value>The models' OnlyIfStartedAtDayBefore or false if model is null</value>
    ''' <returns>The models' OnlyIfStartedAtDayBefore or false if model is null</returns>
    Public Property UseOnlyIfStartedOnPreviousDay As Boolean
        Get
            Return If(_selectedModel?.OnlyIfStartedAtDayBefore, False)
        End Get
        Set(value As Boolean)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.OnlyIfStartedAtDayBefore <> value Then
                _selectedModel.OnlyIfStartedAtDayBefore = value
                OnModelChanged(NameOf(UseOnlyIfStartedOnPreviousDay))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model ValueType
    ''' </summary>
    ''' <value>The models' ValueType or Durchschnitt if model is null</value>
    ''' <returns>The models' ValueType or Durchschnitt if model is null</returns>
    Public Property ValueSource As AbrechnungsmodellWerteTypen
        Get
            ' Without a model, this reports Durchschnitt rather than the enum's zero value.
            Return If(_selectedModel?.ValueType, AbrechnungsmodellWerteTypen.Durchschnitt)
        End Get
        Set(value As AbrechnungsmodellWerteTypen)
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.ValueType <> value Then
                _selectedModel.ValueType = value
                OnModelChanged(NameOf(ValueSource))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the selected model Valuefactor
    ''' </summary>
    ''' <value>The models' Valuefactor or 0 if model is null</value>
    ''' <returns>The models' Valuefactor or 0 if model is null</returns>
    Public Property ValueFactor As Single
        Get
            Return If(_selectedModel?.Valuefactor, 0F)
        End Get
        Set(value As Single)
            ' Single values are compared exactly. Any difference, however small, counts as a
            ' change.
            If _selectedModel IsNot Nothing AndAlso _changesOk AndAlso _selectedModel.Valuefactor <> value Then
                _selectedModel.Valuefactor = value
                OnModelChanged(NameOf(ValueFactor))
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
