' Describes one type entry with display data, where pk and Type are two names for the same stored
' enum value.
Imports HumanResourcesEnums


Namespace Common
Public Class Type
    ''' <summary>
    ''' Single backing field for both pk and Type, so assigning either property changes what the
    ''' other returns.
    ''' </summary>
    Private _Type As TypTypen

    Public Property Color As Integer
    Public Property Icon As Byte()
    Public Property Name As String
    Public Property Note As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property SymbolUID As Guid?
    ''' <summary>
    ''' Primary Key
    ''' </summary>
    Public Property pk As TypTypen
        Get
            ' Returns the same value as the Type property.
            Return _Type
        End Get
        Set(value As TypTypen)
            _Type = value
        End Set
    End Property
    Public Property Type As TypTypen
        Get
            Return _Type
        End Get
        Set(value As TypTypen)
            ' Also changes pk, since both properties write this field.
            _Type = value
        End Set
    End Property
    Public Property TypeUID As Guid
End Class
End Namespace
