''' <summary>
''' Keyed by KundeUID, this record stores a Handynummer string and three independent Boolean flags,
''' and holds an overridable Kunden navigation reference.
''' </summary>
Public Class KundenSMSInfo
    Public Property KundeUID As Guid
    Public Property Handynummer As String
    Public Property ErrinnerungenSenden As Boolean
    Public Property DankesnachrichtenSenden As Boolean
    Public Property BestätigungenSenden As Boolean


    Public Overridable Property Kunden As Kunden

End Class
