' Plain data holder for one access entry of a system, linked by SystemUID, with address,
' credentials, grouping and a SortId for ordering; no logic.
Namespace CustomerManagement
    Public Class SystemAccess

#Region "Properties"

        Public Property AccessUID As Guid
        Public Property SystemUID As Guid
        Public Property Address As String
        Public Property Group As String
        Public Property IsService As Boolean
        Public Property Name As String
        Public Property Password As String
        Public Property ServerInfo As String
        Public Property SortId As Integer
        Public Property Via As String

#End Region

    End Class
End Namespace
