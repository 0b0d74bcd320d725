' Holds one attribute that can be attached to an employee, together with the key and name of the
' category and of the group it is filed under. Every member is a private field behind a
' pass-through property. Nothing is validated, computed or kept in sync, so callers fill and read
' it as a flat record.
Namespace EmployeesAdministration.Employee
''' <summary>
''' Modelclass symbolizes a property-attribute for an employee
''' </summary>
Public Class PersonProperty
#Region "Declarations"

    'Attributes
    Private _PropertyUID As Guid
    Private _Name As String
    Private _ShortName As String
    Private _SortId As Integer
    ''' <summary>
    ''' Kept as a plain Integer, so any conversion to a color type is done by the code that uses
    ''' this object.
    ''' </summary>
    Private _Color As Integer
    ''' <summary>
    ''' The getter hands out the same array the setter stored, so changing its bytes through any
    ''' reference changes this object's icon. Nothing is accepted and returned as is.
    ''' </summary>
    Private _Icon As Byte()
    ''' <summary>
    ''' CategoryUID and CategoryName are stored independently, and the same holds for the group
    ''' pair. Updating a key does not update its name, so whoever loads the object must set both for
    ''' them to match.
    ''' </summary>
    Private _CategoryUID As Guid
    Private _CategoryName As String
    Private _GroupUID As Guid
    Private _GroupName As String

#End Region

#Region "Properties"

    Public Property PropertyUID() As Guid
        Get
            Return _PropertyUID
        End Get
        Set(ByVal value As Guid)
            _PropertyUID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            Return _ShortName
        End Get
        Set(ByVal value As String)
            _ShortName = value
        End Set
    End Property

    Public Property SortId() As Integer
        Get
            Return _SortId
        End Get
        Set(ByVal value As Integer)
            _SortId = value
        End Set
    End Property

    Public Property Color() As Integer
        Get
            Return _Color
        End Get
        Set(ByVal value As Integer)
            _Color = value
        End Set
    End Property

    Public Property Icon() As Byte()
        Get
            Return _Icon
        End Get
        Set(ByVal value As Byte())
            _Icon = value
        End Set
    End Property

    ''' <summary>
    ''' Guid of the category under which the property is filed
    ''' </summary>
    Public Property CategoryUID() As Guid
        Get
            Return _CategoryUID
        End Get
        Set(ByVal value As Guid)
            _CategoryUID = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the category under which the property is filed
    ''' </summary>
    Public Property CategoryName() As String
        Get
            Return _CategoryName
        End Get
        Set(ByVal value As String)
            _CategoryName = value
        End Set
    End Property

    Public Property GroupUID() As Guid
        Get
            Return _GroupUID
        End Get
        Set(ByVal value As Guid)
            _GroupUID = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property

#End Region

End Class

End Namespace
