' Holds one contract line for article progress analysis: the article, its category and group with
' display colors, gross and net amounts, an interval type, a deadline month and day, and a
' validity period.
Imports HumanResourcesEnums

Namespace Analysis.ArticleProgress
    Public Class ContractPosition
        Public Property ArticleUID As Guid
        Public Property ArticleColor As Integer
        Public Property ArticleName As String
        Public Property Brutto As Double
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property DeadlineMonth As Integer
        Public Property DeadlineDay As Integer
        Public Property GroupName As String
        Public Property IntervalType As VertragsIntervalle
        Public Property Netto As Double
        Public Property ValidFrom As Date
        ''' <summary>
        ''' ValidTo is nullable while ValidFrom is not, so readers must handle a position without an
        ''' end date.
        ''' </summary>
        Public Property ValidTo As Date?
    End Class
End Namespace
