''' <summary>
''' Holds one dated record keyed by Guid and linked through ArbeitsplatzUID and a FST_Arbeitsplätze
''' reference, with optional Double figures where Nothing marks a missing value rather than zero.
''' </summary>
Public Class UmsatzVorcasts
    Public Property UmsatzVorcastUID As System.Guid
    Public Property Datum As Date
    Public Property ArbeitsplatzUID As System.Guid
    Public Property Geplant As Nullable(Of Double)
    Public Property Echt As Nullable(Of Double)
    ''' <summary>
    ''' Stored on its own; nothing here derives it from Geplant and Echt.
    ''' </summary>
    Public Property Prozent As Nullable(Of Double)
    Public Property Wert As Nullable(Of Double)
    Public Property BudgetProStunde As Nullable(Of Double)
    Public Property UmsatzProStunde As Nullable(Of Double)
    Public Property BudgetProPunkt As Nullable(Of Double)
    Public Property UmsatzProPunkt As Nullable(Of Double)
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze

End Class
