' Plain data model for a warning on a process, found by ProcessId and ProcessType, with its open
' amount, price and WarningTypeId.
Option Strict On
Imports HumanResourcesEnums

Namespace RechnungsManager
    ''' <summary>
    ''' Model zur Tabelle Warning
    ''' </summary>
    Public Class Warning

        Public Property Day As Date
        Public Property OpenAmount As Decimal
        Public Property ProcessId As Integer
        Public Property ProcessType As Vorgangstypen
        Public Property WarningPrice As Decimal
        Public Property WarningTypeId As Integer

    End Class

End Namespace
