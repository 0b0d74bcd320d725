Namespace Analysis.BusinessDiary

    ''' <summary>
    ''' One till journal line for an article sale. Waiter, article, group, main group and cost
    ''' centre ids are nullable, so lines without them still load, and any grouping by these ids
    ''' must handle Nothing.
    ''' </summary>
    Public Class SalesData

#Region "Properties"

        ''' <summary>
        ''' FIBU-PosJournal / TimeStamp
        ''' </summary>
        Public Property TimeStamp As Date

        ''' <summary>
        ''' FIBU-PosJournal / WaiterId
        ''' </summary>
        Public Property WaiterId As Integer?

        ''' <summary>
        ''' FIBU-PosJournal / Income
        ''' </summary>
        Public Property Income As Double

        ''' <summary>
        ''' FIBU-PosJournal / Amount
        ''' </summary>
        Public Property Amount As Integer

        ''' <summary>
        ''' FIBU-PosJournal / Stock
        ''' </summary>
        Public Property Stock As Integer

        ''' <summary>
        ''' FIBU-Article / ID
        ''' </summary>
        Public Property ArticleId As Integer?

        ''' <summary>
        ''' FIBU-Article / Article
        ''' </summary>
        Public Property Article As String

        ''' <summary>
        ''' FIBU-Article / ArticleGroupId
        ''' </summary>
        Public Property ArticleGroupId As Integer?

        ''' <summary>
        ''' FIBU-Article / ArticleGroup
        ''' </summary>
        Public Property ArticleGroup As String

        ''' <summary>
        ''' FIBU-Article / MainGroupId
        ''' </summary>
        Public Property MainGroupId As Integer?

        ''' <summary>
        ''' FIBU-Article / MainGroup
        ''' </summary>
        Public Property MainGroup As String

        ''' <summary>
        ''' FIBU-Article / CostCenterId
        ''' </summary>
        Public Property CostCenterId As Integer?


#End Region 'Properties

    End Class

End Namespace
