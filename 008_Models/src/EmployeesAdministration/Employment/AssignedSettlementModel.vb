' Links one employment to a settlement model for a validity period and carries the wage figures
' that go with that assignment. The model's key and its display name are kept side by side. All
' values pass through the properties unchanged.
Namespace EmployeesAdministration.Employment
''' <summary>
''' Modelclass symbolizes an assigned settlement model
''' </summary>
Public Class AssignedSettlementModel

#Region "Declarations"

    'Attributes
    Private _AssignedSettlementModelUID As Guid
    Private _EmploymentUID As Guid
    Private _SettlementModelUID As Guid
    ''' <summary>
    ''' This name is not looked up from SettlementModelUID; the two stay consistent only if the
    ''' loader sets both.
    ''' </summary>
    Private _SettlementModel As String
    ''' <summary>
    ''' ValidFrom always holds a Date while ValidUntil may be Nothing; the order of the two is not
    ''' checked here.
    ''' </summary>
    Private _ValidFrom As Date
    Private _ValidUntil As Nullable(Of Date)
    ''' <summary>
    ''' The three wage fields are Single, which keeps about seven significant digits. Near 100000,
    ''' representable values are 1/128 apart, so 123456.78 is stored as 123456.78125.
    ''' </summary>
    Private _BasicWage As Single
    Private _HourlyWage As Single
    Private _MonthlySalary As Single

#End Region

#Region "Properties"

    Public Property AssignedSettlementModelUID() As Guid
        Get
            Return _AssignedSettlementModelUID
        End Get
        Set(ByVal value As Guid)
            _AssignedSettlementModelUID = value
        End Set
    End Property

    Public Property EmploymentUID() As Guid
        Get
            Return _EmploymentUID
        End Get
        Set(ByVal value As Guid)
            _EmploymentUID = value
        End Set
    End Property

    Public Property SettlementModelUID() As Guid
        Get
            Return _SettlementModelUID
        End Get
        Set(ByVal value As Guid)
            _SettlementModelUID = value
        End Set
    End Property

    Public Property SettlementModel() As String
        Get
            Return _SettlementModel
        End Get
        Set(ByVal value As String)
            _SettlementModel = value
        End Set
    End Property

    Public Property ValidFrom() As Date
        Get
            Return _ValidFrom
        End Get
        Set(ByVal value As Date)
            _ValidFrom = value
        End Set
    End Property

    Public Property ValidUntil() As Nullable(Of Date)
        Get
            Return _ValidUntil
        End Get
        Set(ByVal value As Nullable(Of Date))
            _ValidUntil = value
        End Set
    End Property

    Public Property BasicWage() As Single
        Get
            Return _BasicWage
        End Get
        Set(ByVal value As Single)
            _BasicWage = value
        End Set
    End Property

    Public Property HourlyWage() As Single
        Get
            Return _HourlyWage
        End Get
        Set(ByVal value As Single)
            _HourlyWage = value
        End Set
    End Property

    Public Property MonthlySalary() As Single
        Get
            Return _MonthlySalary
        End Get
        Set(ByVal value As Single)
            _MonthlySalary = value
        End Set
    End Property

#End Region

End Class

End Namespace
