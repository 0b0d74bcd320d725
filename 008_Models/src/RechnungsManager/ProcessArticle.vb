' Plain data model for an article as used in processes, with its names, prices, tax, sales
' account, staff costs and resource usage.
Option Strict On

Namespace RechnungsManager
    ''' <summary>
    ''' Model zu ProcessArticle Table
    ''' </summary>
    Public Class ProcessArticle

        Public Property ArticleId As Integer
        Public Property Brutto As Decimal
        Public Property EmployeeCosts As Decimal
        Public Property EmployeeHours As Decimal
        Public Property LongName As String
        Public Property Name As String
        ''' <summary>
        ''' Brutto, Netto and Tax are stored separately, and nothing here derives one from another,
        ''' so callers must keep them consistent.
        ''' </summary>
        Public Property Netto As Decimal
        Public Property RessourceUsage As Decimal
        Public Property SalesAccount As Integer
        Public Property SearchName As String
        Public Property ShortName As String
        Public Property Tax As Decimal

    End Class

End Namespace
