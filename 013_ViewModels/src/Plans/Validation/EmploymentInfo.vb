Imports Models.Employees
Imports Models.Plans.Validation

Namespace Plans.Validation
''' <summary>
''' What the plan check caches per employment: the employment, its usabilities, and the contract
''' figures the validation rules read through IPlanValidationEmploymentInfo.
''' </summary>
Public Class EmploymentInfo
    Implements IPlanValidationEmploymentInfo

    ''' <summary>
    ''' Wraps an Employment for the plan check. Every interface property reads and writes through
    ''' Employment, so Employment must be set before any of them is used. Usabilities is only
    ''' stored.
    ''' </summary>
    Public Property Employment As Employment
    Public Property Usabilities As IList(Of EmploymentUsability)

    Public Property EmploymentId As Guid Implements IPlanValidationEmploymentInfo.EmploymentId
        Get
            Return Employment.EmploymentUID
        End Get
        Set(value As Guid)
            Employment.EmploymentUID = value
        End Set
    End Property

    ''' <summary>Age in full years today; Nothing without a birthday.</summary>
    Public Property Age As Integer? Implements IPlanValidationEmploymentInfo.Age
        Get
            If Not Employment.EmployeeBirthday.HasValue Then Return Nothing
            Dim birthday = Employment.EmployeeBirthday.Value.Date
            ' Counts calendar years, then takes one off if this year's birthday is still ahead.
            ' Example: someone born in December of year Y gets 30 in June of year Y+31.
            Dim years = Date.Today.Year - birthday.Year
            If birthday.AddYears(years) > Date.Today Then years -= 1
            Return years
        End Get
        Set(value As Integer?)
            ' Stores today minus the given years, so reading Age back on the same day returns the
            ' same value. The original birthday is replaced.
            Employment.EmployeeBirthday = If(value.HasValue, Date.Today.AddYears(-value.Value), CType(Nothing, Date?))
        End Set
    End Property

    Public Property MonthlyHours As Double Implements IPlanValidationEmploymentInfo.MonthlyHours
        Get
            Return Employment.MonthlyHoursContract
        End Get
        Set(value As Double)
            Employment.MonthlyHoursContract = value
        End Set
    End Property

    Public Property WeeklyHours As Double Implements IPlanValidationEmploymentInfo.WeeklyHours
        Get
            Return Employment.WeeklyHoursContract
        End Get
        Set(value As Double)
            Employment.WeeklyHoursContract = value
        End Set
    End Property
End Class
End Namespace
