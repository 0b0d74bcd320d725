' Holds one cashbook booking: its keys, dates, amounts and tax figures, plus the display names of
' the account, customer, employee, project and other records it refers to. Real and planned money
' are each kept as an income/expense pair. The RealValue and PlannedValue setters split one signed
' total into that pair. Amount and Factor, and their planned twins, tie that total to a count
' times a unit price. The income, expense and value setters raise BookingValueChanging before
' writing, then report the changed and derived members through OnPropertyChanged, and CopyFrom
' fills an instance from another booking.
Imports HumanResourcesEnums

Namespace Cashbook

    ''' <summary>
    ''' Base representation of a database booking for the cashbook.
    ''' </summary>
    Public Class Booking
        Inherits NotifierObject

        ''' <summary>
        ''' Raised with this booking by the income, expense and value setters before their fields
        ''' change, so handlers still read the old amounts; Amount and Factor raise it only through
        ''' RealValue, PlannedAmount and PlannedFactor only through PlannedValue.
        ''' </summary>
        Public Event BookingValueChanging(ByVal sender As Booking)

        ''' <summary>
        ''' booking primary key
        ''' </summary>
        Public Property BookingUID As Guid

        Public Property BonDay As Date

        ''' <summary>
        ''' booking number for day
        ''' </summary>
        Public Property BookingNumber As Int16

        Public Property BookingType As BuchungsTypen

        Public Property CostcenterUID As Guid

        Public Property CreatedAt As Date

        Public Property CreationProgramId As Integer

        Public Property CreatorUID As Guid


        Public Property ExpensesNetto As Single

        Public Property IncomeNetto As Single

        Public Property IsDeleted As Boolean

        ''' <summary>
        ''' -> if passed a booking with a linkuid this one is set to deleted if done
        ''' </summary>
        Public Property LinkUID As Guid?

        Public Property LinkType As BuchungLinkTypen

        Public Property StateUID As Guid?

        Public Property TaxAmount As Single

        Public Property TaxSet As Single

        Public Property VisibilityLevel As Sichtbarkeitslevel

        Public Property SettlementBatchId As Guid?

        Public Property SettlementId As Guid?

#Region "Propertychanging here"

        Private _bookingText As String
        Public Property BookingText As String
            Get
                Return _bookingText
            End Get
            Set(value As String)
                ' String.Equals treats Nothing and an empty string as different, so switching
                ' between them still counts as a change and notifies.
                If Not String.Equals(_bookingText, value) Then
                    _bookingText = value
                    OnPropertyChanged("BookingText")
                End If
            End Set
        End Property


        Private _day As Date
        Public Property Day As Date
            Get
                Return _day
            End Get
            Set(value As Date)
                ' Date comparison includes the time of day, so a change only in the time also
                ' counts as a change.
                If _day <> value Then
                    _day = value
                    OnPropertyChanged("Day")
                End If
            End Set
        End Property

        Private _expenses As Single
        Public Property Expenses As Single
            Get
                Return _expenses
            End Get
            Set(value As Single)
                ' The event fires before the field is written, and RealValue is notified as well
                ' because it is derived from this field; Income below follows the same order.
                If _expenses <> value Then
                    RaiseEvent BookingValueChanging(Me)
                    _expenses = value
                    OnPropertyChanged("Expenses")
                    OnPropertyChanged("RealValue")
                End If
            End Set
        End Property

        Private _income As Single
        Public Property Income As Single
            Get
                Return _income
            End Get
            Set(value As Single)
                If _income <> value Then
                    RaiseEvent BookingValueChanging(Me)
                    _income = value
                    OnPropertyChanged("Income")
                    OnPropertyChanged("RealValue")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Income minus Expenses rounded to two decimal places, e.g. Income 20 and Expenses 7.5
        ''' give 12.5; unlike RealValue it is rounded and has no setter.
        ''' </summary>
        Public ReadOnly Property Difference As Single
            Get
                Return CSng(Math.Round(Income - Expenses, 2))
            End Get
        End Property

        Private _note As String
        Public Property Note As String
            Get
                Return _note
            End Get
            Set(value As String)
                If Not String.Equals(_note, value) Then
                    _note = value
                    OnPropertyChanged("Note")
                End If
            End Set
        End Property

        Private _plannedExpenses As Decimal
        Public Property PlannedExpenses As Decimal
            Get
                Return _plannedExpenses
            End Get
            Set(value As Decimal)
                If _plannedExpenses <> value Then
                    RaiseEvent BookingValueChanging(Me)
                    _plannedExpenses = value
                    OnPropertyChanged("PlannedExpenses")
                    OnPropertyChanged("PlannedValue")
                End If
            End Set
        End Property

        Private _plannedIncome As Decimal
        Public Property PlannedIncome As Decimal
            Get
                Return _plannedIncome
            End Get
            Set(value As Decimal)
                If _plannedIncome <> value Then
                    RaiseEvent BookingValueChanging(Me)
                    _plannedIncome = value
                    OnPropertyChanged("PlannedIncome")
                    OnPropertyChanged("PlannedValue")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Signed planned total, where a positive result means planned income and a negative one
        ''' planned expenses.
        ''' </summary>
        Public Property PlannedValue As Decimal
            Get
                Return _plannedIncome - _plannedExpenses
            End Get
            Set(value As Decimal)
                If PlannedValue <> value Then
                    RaiseEvent BookingValueChanging(Me)
                    ' Both parts are cleared and the signed value goes into one of them: a
                    ' positive value becomes PlannedIncome, while zero or a negative value becomes
                    ' PlannedExpenses as its absolute amount, e.g. -25 gives PlannedExpenses 25
                    ' and PlannedIncome 0. The fields are written directly, so the part setters do
                    ' not raise BookingValueChanging a second time.
                    _plannedExpenses = Nothing
                    _plannedIncome = Nothing

                    If value > 0 Then
                        _plannedIncome = value
                    Else
                        _plannedExpenses = value * -1
                    End If

                    OnPropertyChanged("PlannedValue")
                    OnPropertyChanged("PlannedExpenses")
                    OnPropertyChanged("PlannedIncome")
                    OnPropertyChanged("PlanRealDifference")

                End If
            End Set
        End Property

        Public Property RealValue As Single
            Get
                Return _income - _expenses
            End Get
            Set(value As Single)
                If RealValue <> value Then
                    RaiseEvent BookingValueChanging(Me)

                    ' Same split as PlannedValue on the Single fields: setting 12 leaves Income 12
                    ' and Expenses 0, and setting -8 leaves Expenses 8 and Income 0, so after a
                    ' change through this setter only one part is non-zero.
                    _expenses = Nothing
                    _income = Nothing

                    If value > 0 Then
                        _income = value
                    Else
                        _expenses = value * -1
                    End If

                    OnPropertyChanged("RealValue")
                    OnPropertyChanged("Expenses")
                    OnPropertyChanged("Income")
                    OnPropertyChanged("PlanRealDifference")

                End If

            End Set
        End Property

        ''' <summary>
        ''' Real total minus planned total, e.g. RealValue 12 and PlannedValue 10 give 2.
        ''' </summary>
        Public ReadOnly Property PlanRealDifference As Decimal
            Get
                Return RealValue - PlannedValue
            End Get

        End Property

        Private _amount As Integer
        Public Property Amount As Integer
            Get
                Return _amount
            End Get
            Set(value As Integer)
                If _amount <> value Then
                    ' The old amount decides whether the total or the unit price is kept.
                    Dim oldAmount As Integer = _amount
                    _amount = value

                    ' When the amount leaves 1, the current total is kept and the unit price is
                    ' derived from it. For example, RealValue 12 with the amount going from 1 to 3
                    ' gives Factor 4. The factor keeps the sign of the total.
                    If oldAmount = 1 Then
                        ' Going from 1 to 0 skips the division and keeps the previous Factor,
                        ' which is still announced.
                        If value <> 0 Then
                            ' The quotient is written to the field directly, so it is neither
                            ' rounded to two decimals nor put through the Fiktiv sign rule of the
                            ' Factor setter.
                            _factor = RealValue / value
                        End If
                        OnPropertyChanged("Factor")
                    Else
                        ' From any other amount the unit price is kept and the total recomputed,
                        ' e.g. Factor 4 with the amount going from 3 to 5 gives RealValue 20,
                        ' which passes through the RealValue setter and its event and split.
                        RealValue = value * _factor
                    End If

                    OnPropertyChanged("Amount")
                End If
            End Set
        End Property

        Private _factor As Single
        Public Property Factor As Single
            Get
                Return _factor
            End Get
            Set(value As Single)
                ' Rounded to two decimals before the comparison, so values that are equal after
                ' rounding cause no change.
                value = CSng(Math.Round(value, 2))

                ' For Fiktiv bookings the unit price is forced negative, e.g. 4.567 becomes -4.57.
                If BookingType = BuchungsTypen.Fiktiv Then
                    value = Math.Abs(value) * -1
                End If

                If _factor <> value Then
                    _factor = value
                    ' The total follows unit price times the current amount, e.g. -4.57 with
                    ' Amount 3 gives RealValue of about -13.71, stored as Expenses; with Amount 0
                    ' the total becomes 0.
                    RealValue = value * _amount
                    OnPropertyChanged("Factor")
                End If
            End Set
        End Property

        Private _plannedAmount As Integer
        Public Property PlannedAmount As Integer
            Get
                Return _plannedAmount
            End Get
            Set(value As Integer)
                If _plannedAmount <> value Then
                    ' Planned twin of Amount: leaving 1, the planned unit price is derived from
                    ' PlannedValue converted to Single; from any other amount, PlannedValue is
                    ' recomputed as amount times PlannedFactor.
                    Dim oldAmount As Integer = _plannedAmount
                    _plannedAmount = value

                    If oldAmount = 1 Then
                        If value <> 0 Then
                            _plannedFactor = CSng(PlannedValue) / value
                        End If
                        OnPropertyChanged("PlannedFactor")
                    Else
                        PlannedValue = value * _plannedFactor
                    End If

                    OnPropertyChanged("PlannedAmount")
                End If
            End Set
        End Property

        Private _plannedFactor As Single
        Public Property PlannedFactor As Single
            Get
                Return _plannedFactor
            End Get
            Set(value As Single)
                ' Same two-decimal rounding and Fiktiv sign rule as Factor, applied to the planned
                ' unit price before the comparison.
                value = CSng(Math.Round(value, 2))

                If BookingType = BuchungsTypen.Fiktiv Then
                    value = Math.Abs(value) * -1
                End If

                If _plannedFactor <> value Then
                    _plannedFactor = value
                    PlannedValue = value * _plannedAmount
                    OnPropertyChanged("PlannedFactor")
                End If
            End Set
        End Property

#End Region


        Public Property AccountUID As Guid

        Public Property AccountName As String

        Public Property AccountCategoryColor As Integer

        Public Property AccountCategoryName As String

        Public Property AccountCategorySortId As Integer

        Public Property AccountCategoryUID As Guid?


        Public Property AccountGroupUID As Guid?

        Public Property AccountGroupColor As Integer

        Public Property AccountGroupName As String

        Public Property AccountGroupSortId As Integer


        Private _accountNumber As Integer
        Public Property AccountNumber As Integer
            Get
                Return _accountNumber
            End Get
            Set(value As Integer)
                If _accountNumber <> value Then
                    _accountNumber = value
                    OnPropertyChanged("AccountNumber")
                End If
            End Set
        End Property

        Public Property CustomerUID As Guid?

        Public Property CustomerName As String

        Public Property DayReportGroupUID As Guid?

        Public Property DayReportGroupColor As Integer

        Public Property DayReportGroupName As String

        Public Property DayReportGroupSortId As Integer

        Public Property EmploymentUID As Guid

        Public Property EmploymentBusinessName As String

        Public Property EmploymentCategory As MitarbeiterKategorie

        Public Property EmploymentDepartmentName As String

        Public Property EmploymentGroupName As String

        Public Property EmployeeName As String

        Public Property EmployeeShortname As String

        Public Property LorvatorAccountId As Guid?

        Public Property LorvatorAccountName As String

        Public Property MoneyAccountUID As Guid

        Public Property MoneyAccountColor As Integer

        Public Property MoneyAccountShortname As String

        Public Property PartnerUID As Guid?

        Public Property PartnerName As String

        Public Property ProjectUID As Guid?

        Public Property ProjectName As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies another booking into this one; a Nothing argument leaves this instance unchanged.
        ''' </summary>
        Public Sub CopyFrom(ByVal dbBooking As Booking)
            If dbBooking IsNot Nothing Then

                ' Most values go through the property setters, so differing values raise
                ' OnPropertyChanged, and for Expenses, Income, PlannedExpenses and PlannedIncome
                ' also BookingValueChanging on this instance. Members not assigned here, such as
                ' LinkUID, LinkType, SettlementId, SettlementBatchId and the account category and
                ' group fields, keep their current values.
                With dbBooking
                    AccountName = .AccountName
                    AccountNumber = .AccountNumber
                    AccountUID = .AccountUID
                    BonDay = .BonDay
                    BookingNumber = .BookingNumber
                    BookingText = .BookingText
                    BookingType = .BookingType
                    BookingUID = .BookingUID
                    CostcenterUID = .CostcenterUID
                    CreatedAt = .CreatedAt
                    CreationProgramId = .CreationProgramId
                    CreatorUID = .CreatorUID
                    CustomerName = .CustomerName
                    CustomerUID = .CustomerUID
                    Day = .Day
                    DayReportGroupColor = .DayReportGroupColor
                    DayReportGroupName = .DayReportGroupName
                    DayReportGroupUID = .DayReportGroupUID
                    EmployeeName = .EmployeeName
                    EmploymentUID = .EmploymentUID
                    Expenses = .Expenses
                    ExpensesNetto = .ExpensesNetto
                    Income = .Income
                    IncomeNetto = .IncomeNetto
                    IsDeleted = .IsDeleted
                    MoneyAccountUID = .MoneyAccountUID
                    MoneyAccountColor = .MoneyAccountColor
                    MoneyAccountShortname = .MoneyAccountShortname
                    Note = .Note
                    PartnerName = .PartnerName
                    PartnerUID = .PartnerUID
                    ProjectUID = .ProjectUID
                    ProjectName = .ProjectName
                    PlannedExpenses = .PlannedExpenses
                    PlannedIncome = .PlannedIncome
                    StateUID = .StateUID
                    TaxAmount = .TaxAmount
                    TaxSet = .TaxSet
                    VisibilityLevel = .VisibilityLevel
                    ' Unit prices and amounts are written to the fields directly, so the Amount
                    ' and Factor setters do not recompute the totals just copied, and no
                    ' notifications are raised for these four.
                    _factor = .Factor
                    _amount = .Amount
                    _plannedAmount = .PlannedAmount
                    _plannedFactor = .PlannedFactor

                End With
            End If
        End Sub
    End Class
End Namespace
