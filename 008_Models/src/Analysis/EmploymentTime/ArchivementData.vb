' Carries one employment's master data, dates, photo and five period counts for an employment-time
' analysis. The counts are kept in private backing fields, and each setter turns 0 into Nothing. A
' caller that assigns 0 therefore reads back an empty value. This lets zero and missing counts be
' treated the same way.
Imports HumanResourcesEnums

Namespace Analysis.EmploymentTime
Public Class ArchivementData

    ''' <summary>
    ''' Only the setters below write these fields, so after a set they hold either Nothing or a
    ''' non-zero number.
    ''' </summary>
    Private _employmentYears As Integer?
    Private _employmentMonths As Integer?
    Private _firstArchivement As Integer?
    Private _secondArchivment As Integer?
    Private _lastArchivment As Integer?

    Public Property EmploymentUID As Guid
    Public Property FactoryShort As String
    Public Property DepartmentShort As String
    Public Property Category As MitarbeiterKategorie
    Public Property Gender As Boolean
    Public Property PersNo As Integer
    Public Property CalledName As String
    Public Property Note As String
    Public Property State As Integer
    Public Property Foto As Byte()
    Public Property EmploymentStart As Date?
    Public Property EmploymentEnd As Date?
    Public Property TestStart As Date?
    Public Property TestEnd As Date?
    Public Property EmploymentYears As Integer?
        Get
            Return _employmentYears
        End Get
        Set(value As Integer?)
            ' A Nothing input makes the comparison Nothing, which If treats as false, so Nothing
            ' stays Nothing. For example, setting 0 stores Nothing, while setting 3 stores 3.
            _employmentYears = If(value = 0, Nothing, value)
        End Set
    End Property

    Public Property EmploymentMonths As Integer?
        Get
            Return _employmentMonths
        End Get
        Set(value As Integer?)
            _employmentMonths = If(value = 0, Nothing, value)
        End Set
    End Property

    Public Property FirstArchivementTimes As Integer?
        Get
            Return _firstArchivement
        End Get
        Set(value As Integer?)
            _firstArchivement = If(value = 0, Nothing, value)
        End Set
    End Property

    Public Property SecondArchivementTimes As Integer?
        Get
            Return _secondArchivment
        End Get
        Set(value As Integer?)
            _secondArchivment = If(value = 0, Nothing, value)
        End Set
    End Property

    Public Property LastArchivementTimes As Integer?
        Get
            Return _lastArchivment
        End Get
        Set(value As Integer?)
            _lastArchivment = If(value = 0, Nothing, value)
        End Set
    End Property
End Class
End Namespace
