' Link record joining one model to one FST_Fehlgründe entry, keyed by its own ZuweisungUID, with
' object references to both sides.
Option Strict On
Option Explicit On

Public Class FST_Abrechnungsmodelle_Fehlgründe
    Public Property ZuweisungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property FehlgrundUID As System.Guid
    Public Overridable Property FST_Fehlgründe As FST_Fehlgründe
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle

End Class
