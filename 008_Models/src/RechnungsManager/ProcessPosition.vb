' Plain data model for one line of a process, tied to its process by ProcessId and ProcessType and
' to an article by ArticleId.
Option Strict On
Imports HumanResourcesEnums

Namespace RechnungsManager
    ''' <summary>
    ''' Model for Processposition Table
    ''' </summary>
    Public Class ProcessPosition

        ''' <summary>
        ''' ArticleAmount is an Integer, so a line holds whole quantities only.
        ''' </summary>
        Public Property ArticleAmount As Integer
        Public Property ArticleId As Integer
        Public Property ArticlePrice As Decimal
        Public Property DiscountPercent As Decimal
        Public Property DiscountAmount As Decimal
        Public Property IsInSummary As Boolean
        ''' <summary>
        ''' 1. Positon, 2. Position
        ''' </summary>
        Public Property Position As Integer
        Public Property ProcessId As Integer
        Public Property ProcessType As Vorgangstypen
        Public Property TaxAmount As Decimal
        Public Property TaxSet As Decimal
        Public Property Text As String
        ''' <summary>
        ''' TotalAmount, TaxAmount and DiscountAmount are stored values, and no property here
        ''' computes them from price, amount, discount percent or tax set.
        ''' </summary>
        Public Property TotalAmount As Decimal

    End Class

End Namespace
