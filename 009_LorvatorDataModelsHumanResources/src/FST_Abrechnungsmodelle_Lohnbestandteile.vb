' Link record assigning one Lohnbestandteil to one model, holding its own ZuweisungUID, both Guid
' keys, and an object reference for each side.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Lohnbestandteile
    Public Property ZuweisungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property LohnbestandteilUID As System.Guid
    Public Overridable Property Lohnbestandteile As Lohnbestandteile
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle

End Class
