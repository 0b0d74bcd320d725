''' <summary>
''' Stores one date's gross and net budget and plan amounts for a Planzahlen record, linked back
''' through PlanzahlUID and the Planzahlen navigation property.
''' </summary>
Public Class PlanzahlenTage

    Public Property TagUID As System.Guid
    Public Property PlanzahlUID As System.Guid
    Public Property Datum As Date
    Public Property BudgetBrutto As Decimal
    Public Property BudgetNetto As Decimal
    Public Property PlanbetragBrutto As Decimal
    Public Property PlanbetragNetto As Decimal

    'Navigation

    Public Overridable Property Planzahlen As Planzahlen

End Class
