' Carries two image byte arrays for one employee, keyed by EmployeeUID. Both arrays are stored and
' returned by reference, without copying or size checks.
Namespace EmployeesAdministration.Employee
''' <summary>
''' Modelclass symbolizes the photo information about an employee
''' </summary>
Public Class Photo

#Region "Declarations"

    'Attributes
    Private _EmployeeUID As Guid
    ''' <summary>
    ''' Nothing is converted here: BigPicture and SmallPicture are separate arrays, and neither is
    ''' derived from the other.
    ''' </summary>
    Private _BigPicture As Byte()
    Private _SmallPicture As Byte()

#End Region

#Region "Properties"

    Public Property EmployeeUID() As Guid
        Get
            Return _EmployeeUID
        End Get
        Set(ByVal value As Guid)
            _EmployeeUID = value
        End Set
    End Property

    Public Property BigPicture() As Byte()
        Get
            Return _BigPicture
        End Get
        Set(ByVal value As Byte())
            _BigPicture = value
        End Set
    End Property

    Public Property SmallPicture() As Byte()
        Get
            Return _SmallPicture
        End Get
        Set(ByVal value As Byte())
            _SmallPicture = value
        End Set
    End Property

#End Region

End Class

End Namespace
