' Sales waiter record holding identity, change time, number, stock value, and first, last and nick
' names.
Namespace Sales
Public Class Waiter
    Public Property Id As Guid
    Public Property ChangedAt As Date
    Public Property Number As Integer
    Public Property Stock As Integer
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Nickname As String

End Class
End Namespace
