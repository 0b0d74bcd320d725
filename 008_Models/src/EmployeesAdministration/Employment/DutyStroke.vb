' Associates a company with an employment, with a distance and an optional validity range, plus
' the company's name and color stored next to its key. The class only stores values. Nothing here
' computes the distance or checks the dates.
Namespace EmployeesAdministration.Employment
''' <summary>
''' Modelclass symbolizes a duty stroke
''' </summary>
Public Class DutyStroke

#Region "Declarations"

    'Attributes
    Private _DutyStrokeUID As Guid
    Private _EmploymentUID As Guid
    Private _CompanyUID As Guid
    Private _Company As String
    ''' <summary>
    ''' An Integer color value; converting it to a drawable color is left to callers.
    ''' </summary>
    Private _CompanyColor As Integer
    ''' <summary>
    ''' Single, so distances keep about seven significant digits. No unit is fixed by this class,
    ''' and negative values are accepted.
    ''' </summary>
    Private _Distance As Single
    ''' <summary>
    ''' Both bounds are nullable, so a record may have neither, one or both. A ValidUntil before
    ''' ValidFrom is stored without complaint.
    ''' </summary>
    Private _ValidFrom As Nullable(Of Date)
    Private _ValidUntil As Nullable(Of Date)

#End Region

#Region "Properties"

    Public Property DutyStrokeUID() As Guid
        Get
            Return _DutyStrokeUID
        End Get
        Set(ByVal value As Guid)
            _DutyStrokeUID = value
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

    Public Property CompanyUID() As Guid
        Get
            Return _CompanyUID
        End Get
        Set(ByVal value As Guid)
            _CompanyUID = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return _Company
        End Get
        Set(ByVal value As String)
            _Company = value
        End Set
    End Property

    Public Property CompanyColor() As Integer
        Get
            Return _CompanyColor
        End Get
        Set(ByVal value As Integer)
            _CompanyColor = value
        End Set
    End Property

    Public Property Distance() As Single
        Get
            Return _Distance
        End Get
        Set(ByVal value As Single)
            _Distance = value
        End Set
    End Property

    Public Property ValidFrom() As Nullable(Of Date)
        Get
            Return _ValidFrom
        End Get
        Set(ByVal value As Nullable(Of Date))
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

#End Region

End Class

End Namespace
