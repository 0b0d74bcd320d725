' Holds one plan entry for the info board as a flat set of auto-implemented properties, with no
' logic of its own. Beside the plan's own day, times and status, it carries the planned activity,
' business, department and workplace, the employee's contact data and photo, and a second group
' for the employment's default activity, business, department and workplace. Nothing is validated
' or derived here, so whatever fills an instance decides which fields are set.
Namespace Infoboard

  Public Class Plan
    Public Property PlanUID As System.Guid
    Public Property ActivityName As System.String
    Public Property BookingDay As System.DateTime
    ''' <summary>
    ''' BookingDay cannot be Nothing, but PlanStart and PlanEnd can, so code that reads the times
    ''' must check HasValue before using Value.
    ''' </summary>
    Public Property PlanEnd As System.Nullable(Of System.DateTime)
    Public Property PlanStart As System.Nullable(Of System.DateTime)
    Public Property State As HumanResourcesEnums.PlanStatus
    Public Property ActivityUID As System.Guid
    Public Property ActivityColor As System.Int32
    Public Property ActivityShortname As System.String
    Public Property ActivitySortId As System.Int32
    Public Property BusinessUID As System.Guid
    Public Property BusinessColor As System.Int32
    Public Property BusinessName As System.String
    Public Property BusinessSortId As System.Int32
    Public Property DepartmentUID As System.Guid
    Public Property DepartmentColor As System.Int32
    Public Property DepartmentName As System.String
    Public Property DepartmentSortId As System.Int32
    Public Property EmploymentUID As System.Guid
    Public Property DisplayEmploymentInStampWatch As System.Boolean
    Public Property Email As System.String
    Public Property EmployeeFoto As System.Byte()
    Public Property EmployeeName As System.String
    Public Property Telefone As System.String
    ''' <summary>
    ''' The EmploymentDefault properties are kept apart from the Activity, Business and Department
    ''' properties above, and nothing here keeps the two groups in step, so their values can differ.
    ''' </summary>
    Public Property EmploymentDefaultActivityUID As System.Guid
    Public Property EmploymentDefaultActivityColor As System.Int32
    Public Property EmploymentDefaultActivityShortname As System.String
    Public Property EmploymentDefaultActivitySortId As System.Int32
    Public Property EmploymentDefaultBusinessUID As System.Guid
    Public Property EmploymentDefaultBusinessColor As System.Int32
    Public Property EmploymentDefaultBusinessName As System.String
    Public Property EmploymentDefaultBusinessSortId As System.Int32
    Public Property EmploymentDefaultDepartmentUID As System.Guid
    Public Property EmploymentDefaultDepartmentColor As System.Int32
    Public Property EmploymentDefaultDepartmentName As System.String
    Public Property EmploymentDefaultDepartmentSortId As System.Int32
    Public Property EmploymentDefaultWorkplaceUID As System.Guid
    Public Property WorkplaceUID As System.Guid
    Public Property WorkplaceColor As System.Int32
    Public Property WorkplaceName As System.String

  End Class

End Namespace
