' Data-only record of three Double values tied to a GültigAb date, carrying a KostenmodellUID and
' a reference to one FST_Kostenmodelle.
Imports System

Public Class FST_Kostenmodelldetails
    Public Property KostenmodelldetailUID As System.Guid
    Public Property KostenmodellUID As System.Guid
    Public Property GültigAb As Date
    Public Property Stundenlohn As Double
    Public Property Stundenkosten As Double
    Public Property Stundenpunkte As Double

    Public Overridable Property FST_Kostenmodelle As FST_Kostenmodelle

End Class
