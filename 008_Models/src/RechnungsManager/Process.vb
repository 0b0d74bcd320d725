' Plain data model for one process record, holding its customer, date, subject, foot text, payment
' fields and its list of positions.
Option Strict On
Imports HumanResourcesEnums

Namespace RechnungsManager
    ''' <summary>
    ''' Model zur Tabelle Processes
    ''' </summary>
    Public Class Process

        Public Property CustomerId As Integer
        Public Property ProcessId As Integer
        Public Property Day As Date
        Public Property FootText As String
        ''' <summary>
        ''' PaidAt is nullable, so Nothing can stand for no payment date.
        ''' </summary>
        Public Property PaidAt As Date?
        Public Property PayAmount As Decimal
        Public Property Subject As String
        Public Property TargetDays As Integer
        Public Property Type As Vorgangstypen

        ''' <summary>
        ''' Positions has no initial value and stays Nothing until a caller assigns a list.
        ''' </summary>
        Public Property Positions As List(Of ProcessPosition)

    End Class

End Namespace
