Namespace TaskManagement
''' <summary>
''' Entries form a tree through ParentUID. ParentUID is not nullable, so every entry has some parent
''' value.
''' </summary>
Public Class FilterData

    Public Property UID As Guid
    Public Property ParentUID As Guid
    Public Property Name As String
    Public Property LongName As String
    Public Property SymbolUID As Guid?
    ''' <summary>
    ''' Entspricht objecticon, ist aber ein byte-image, da es durch strings nicht funktioniert; das Image kann aus dem bytearray
    ''' mit Funktionen an beliebiger Stelle erzeugt werden; ist nullable-byte..da images auch direkt über den SymbolUID referenziert werden können
    ''' </summary>
    Public Property Icon As Byte()
    Public Property IsSelected As Boolean
    Public Property Color As Int32
    ''' <summary>
    ''' Hotkey is nullable but HotkeyModifiers is not, so modifiers keep a value even when no key is
    ''' set.
    ''' </summary>
    Public Property Hotkey As Int32?
    Public Property HotkeyModifiers As HumanResourcesEnums.StatusHotkeyModifiers

End Class
End Namespace
