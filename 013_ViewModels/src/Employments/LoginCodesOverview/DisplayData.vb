' Presents one employment together with an optional login code as a selectable row of an overview.
' Most read-only properties pass values straight through from the wrapped employment, while the
' login values tolerate a missing login code. Changes to the selection are announced through an
' event that carries the row itself.
Imports HumanResourcesEnums
Imports Models

Namespace Employments.LoginCodesOverview
Public Class DisplayData


    ''' <summary>
    ''' Selected state changed for this object
    ''' </summary>
    Public Event IsSelectedChanged(sender As DisplayData)

    Private _isSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set
            ' The event is raised on every assignment, even when the new value equals the old one,
            ' so handlers may run for no real change.
            _isSelected = Value
            ' Passing Me lets one handler, subscribed to many rows, tell which row changed.
            RaiseEvent IsSelectedChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Employment must be assigned before any of the read-only employment properties below are
    ''' read, because their getters use this field directly without a null check.
    ''' </summary>
    Private _employment As Models.Employees.Employment
    ''' <summary>
    ''' The employment for this display
    ''' </summary>
    Public Property Employment As Models.Employees.Employment
        Get
            Return _employment
        End Get
        Set
            _employment = Value
        End Set
    End Property

    ''' <summary>
    ''' loginCode the member is logged in with
    ''' </summary>
    Public Property LoginCode As Models.Employees.LoginCode

    Public ReadOnly Property Birthday() As Date?
        Get
            Return _employment.EmployeeBirthday
        End Get
    End Property

    Public ReadOnly Property BusinessShortname As String
        Get
            Return _employment.BusinessShortname
        End Get
    End Property

    Public ReadOnly Property DepartmentShortname As String
        Get
            Return _employment.DepartmentShortname
        End Get
    End Property

    Public ReadOnly Property EmploymentCategory As MitarbeiterKategorie
        Get
            Return _employment.Category
        End Get
    End Property

    Public ReadOnly Property EmploymentFrom As Date?
        Get
            Return _employment.EmployedFrom
        End Get
    End Property

    Public ReadOnly Property EmploymentUntil As Date?
        Get
            Return _employment.EmployesUntil
        End Get
    End Property

    Public ReadOnly Property Nickname As String
        Get
            Return _employment.EmployeeName
        End Get
    End Property

    Public ReadOnly Property StaffId As Integer
        Get
            Return _employment.EmployeeId
        End Get
    End Property

    Public ReadOnly Property WorkplaceShortname As String
        Get
            Return _employment.WorkplaceShortname
        End Get
    End Property


    Public ReadOnly Property LoginCodeIsActive As Boolean
        Get
            ' If maps a missing login code to False, so an employment without a code shows as
            ' inactive rather than failing.
            Return If(LoginCode?.IsActive, False)
        End Get
    End Property

    Public ReadOnly Property LoginName As String
        Get
            ' The null-conditional access yields Nothing when no login code is assigned, and
            ' LoginUserName below behaves the same way.
            Return LoginCode?.LoginName
        End Get
    End Property

    Public ReadOnly Property LoginUserName As String
        Get
            Return LoginCode?.Username
        End Get
    End Property
    ''' <summary>
    ''' These address properties are set from outside and are not derived from the employment or the
    ''' login code.
    ''' </summary>
    Public Property DefaultEmail As String
    Public Property DefaultMobile As String

    Public Property YeOldeEmail1 As String
    Public Property YeOldeEmail2 As String

End Class
End Namespace
