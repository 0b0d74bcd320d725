Imports HumanResourcesEnums
Namespace TaskManagement
''' <summary>
''' Plain record without change notification. A change to IsSelected or Tasks is not announced to
''' any bound view.
''' </summary>
Public Class Employment

    Public Property UID As Guid
    Public Property Name As String
    Public Property ShortName As String
    ''' <summary>
    ''' Entspricht bild, ist aber ein byte-image, da es durch strings nicht funktioniert; das Image kann aus dem bytearray
    ''' mit Funktionen an beliebiger Stelle erzeugt werden
    ''' </summary>
    Public Property Icon As Byte()
    Public Property IsSelected As Boolean
    Public Property Tasks As Integer
    Public Property Category As MitarbeiterKategorie
    ''' <summary>
    ''' If true -> man, If false -> Woman
    ''' </summary>
    Public Property Gender As Boolean

    ''' <summary>
    ''' The department and factory colours are stored as packed Int32 values, not as colour objects.
    ''' </summary>
    Public Property DepartmentColor As Int32
    Public Property DepartmentShortName As String

    Public Property FactoryColor As Int32
    Public Property FactoryShortName As String

End Class
End Namespace
