' Plain data holder for an article: Guid key, integer ID, state, sort order and name, with no
' logic.
Namespace CustomerManagement
    Public Class BaseArticle

#Region "Properties"

        Public Property ArticleUID As Guid
        Public Property ArticleId As Integer
        Public Property DongleUserCode As Integer
        Public Property CurrentState As Integer
        Public Property Name As String
        Public Property SortId As Integer

#End Region

    End Class
End Namespace
