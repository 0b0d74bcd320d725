''' <summary>
''' Holds a ZuweisungUID key, ProfilUID and KompetenzUID Guids, and Prio, Wertefaktor and Wunschwert
''' values, with references to an FST_Anforderungsprofile and an FST_Properties object.
''' </summary>
Public Class FST_AnforderungsprofilKompetenzen
    Public Property ZuweisungUID As System.Guid
    Public Property ProfilUID As System.Guid
    Public Property KompetenzUID As System.Guid
    Public Property Prio As Integer
    Public Property Wertefaktor As Single
    Public Property Wunschwert As Integer

    Public Overridable Property FST_Anforderungsprofile As FST_Anforderungsprofile
    Public Overridable Property FST_Properties As FST_Properties
End Class
