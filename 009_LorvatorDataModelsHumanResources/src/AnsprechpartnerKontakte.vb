''' <summary>
''' Stores one contact entry of a contact person, such as a typed value with note and info.
''' AnsprechpartnerUID links it to its owner. Unlike on Ansprechpartner, both validity dates are
''' optional here.
''' </summary>
Public Class AnsprechpartnerKontakte
    Public Property KontakUID As Guid
    Public Property AnsprechpartnerUID As Guid
    Public Property Typ As Integer
    Public Property Kontakt As String
    Public Property Notiz As String
    Public Property StatusUID As Nullable(Of Guid)
    Public Property Info As String
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property SortId As Integer

    Public Overridable Property Ansprechpartner As Ansprechpartner
    Public Overridable Property Statuswerte As Statuswerte

End Class
