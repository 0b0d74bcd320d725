''' <summary>
''' Record keyed by BDUID and BDID, with a BetriebUID and a Storno flag.
''' </summary>
Public Class Bedarf
    Public Property BDUID As System.Guid
    Public Property BDID As Integer
    Public Property BetriebUID As System.Guid
    Public Property BDName As String
    Public Property Storno As Boolean

End Class
