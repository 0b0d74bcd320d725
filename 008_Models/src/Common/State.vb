' Describes one status value with display data (names, color, icon, symbol) and a hotkey whose
' modifier keys are stored as bit flags and tested by HasModifier.
Imports HumanResourcesEnums


Namespace Common
Public Class State
    Public Property Color As Integer
    Public Property Hotkey As Integer
    Public Property HotkeyModifiers As StatusHotkeyModifiers
    Public Property Icon As Byte()
    Public Property InternalValue As Integer
    Public Property IsSetAsDefault As Boolean
    Public Property Name As String
    Public Property Note As String
    Public Property ShortName As String
    Public Property SortId As Integer
    Public Property StateUID As Guid
    Public Property SymbolUID As Guid?
    Public Property Type As StatuswerteTypen

    Public Function HasModifier(key As StatusHotkeyModifiers) As Boolean
        ' True only when every bit set in key is also set in HotkeyModifiers. With modifiers 1 Or
        ' 4, key 4 gives True and key 6 gives False; a key of 0 always gives True.
        Return (Me.HotkeyModifiers And key) = key
    End Function
End Class
End Namespace
