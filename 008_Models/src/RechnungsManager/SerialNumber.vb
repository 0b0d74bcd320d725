' Plain data model for a serial number record tied to a customer by CustomerId, with number,
' check, type and version fields.
Option Strict On

Namespace RechnungsManager
    ''' <summary>
    ''' Model zur Tabelle SerialNumber
    ''' Einforderung eines Lizenzschlüssels
    ''' </summary>
    Public Class SerialNumber
        Public Property Check As Integer
        Public Property CustomerId As Integer
        Public Property Net As Integer
        Public Property Note As String
        Public Property Number As String
        ''' <summary>
        ''' Time is a Date, so it holds both a date and a time of day.
        ''' </summary>
        Public Property Time As Date
        Public Property Type As Integer
        Public Property Version As Integer

    End Class

End Namespace
