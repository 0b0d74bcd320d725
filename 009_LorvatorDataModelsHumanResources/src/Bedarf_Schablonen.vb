''' <summary>
''' All fields except the BDSUID key, the BDSidx integer and the Notiz string are nullable, so a row
''' can leave any value unset. References come as UID and integer ID pairs for BD, AP, EV, TÄ and
''' QF. After them come anz, a von/bis date pair, and Std and Pause as Doubles.
''' </summary>
Public Class Bedarf_Schablonen
    Public Property BDSUID As System.Guid
    Public Property BDSidx As Integer
    Public Property BDUID As Nullable(Of System.Guid)
    Public Property BDID As Nullable(Of Integer)
    Public Property APUID As Nullable(Of System.Guid)
    Public Property APID As Nullable(Of Integer)
    Public Property EVUID As Nullable(Of System.Guid)
    Public Property EVID As Nullable(Of Integer)
    Public Property TÄUID As Nullable(Of System.Guid)
    Public Property TÄID As Nullable(Of Integer)
    Public Property anz As Nullable(Of Integer)
    Public Property QFUID As Nullable(Of System.Guid)
    Public Property QFID As Nullable(Of Integer)
    Public Property von As Nullable(Of Date)
    Public Property bis As Nullable(Of Date)
    Public Property Std As Nullable(Of Double)
    Public Property Pause As Nullable(Of Double)
    Public Property Notiz As String

End Class
