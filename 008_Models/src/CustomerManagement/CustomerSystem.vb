' Describes one system of a customer, with its OS, terminal server type, kind, sort order and
' validity range, plus a flat copy of its state's color, name and short name.
Imports HumanResourcesEnums

Namespace CustomerManagement

    Public Class CustomerSystem

        Public Property SystemUID As Guid
        Public Property CustomerUID As Guid
        Public Property AddressUID As Guid?
        Public Property AddressName As String
        Public Property Info As String
        Public Property Name As String
        Public Property Note As String
        Public Property OS As Betriebssysteme
        Public Property SortId As Integer
        Public Property SysId As String
        Public Property TerminalServerType As TerminalServerTypen
        ''' <summary>
        ''' The brackets let the keyword Type serve as the property name.
        ''' </summary>
        Public Property [Type] As Systemarten
        Public Property ValidFrom As DateTime?
        Public Property ValidTo As DateTime?
        Public Property StateUID As Guid?
        Public Property StateColor As Integer
        Public Property StateName As String
        Public Property StateShortname As String

    End Class

End Namespace
