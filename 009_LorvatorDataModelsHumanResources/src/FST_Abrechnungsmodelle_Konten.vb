' Link record joining one model to one Konto by Guid keys, with its own ZuweisungUID and
' references to both objects.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Konten
    Public Property ZuweisungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property KontoUID As System.Guid
    Public Overridable Property Konten As Konten
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle

End Class
