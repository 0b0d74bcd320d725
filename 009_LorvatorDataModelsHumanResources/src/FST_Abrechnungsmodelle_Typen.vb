Option Strict On
Option Explicit On

''' <summary>
''' Link record joining one model to one Typen entry by Guid keys, with its own ZuweisungUID and
''' references to both objects.
''' </summary>
Public Class FST_Abrechnungsmodelle_Typen
    Public Property ZuweisungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property TypUID As System.Guid
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property Typen As Typen

End Class
