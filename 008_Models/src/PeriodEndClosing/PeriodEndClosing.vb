' Plain record of a period-end closing for one business and department over a From–Until date
' span.
Namespace PeriodEndClosing
    Public Class PeriodEndClosing
        Public Property PeriodEndClosingId As Guid
        Public Property BusinessId As Guid
        Public Property DepartmentId As Guid
        Public Property Title As String
        Public Property State As PeriodEndClosingState
        Public Property From As Date
        ''' <summary>
        ''' The brackets are needed because Until is a Visual Basic keyword.
        ''' </summary>
        Public Property [Until] As Date
        Public Property CreatorId As Guid
        Public Property CreatedAt As Date
    End Class
End Namespace
