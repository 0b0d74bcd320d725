' Links one named, colored employment to a post through PostId, with a timestamp.
Namespace Posts
Public Class ReceiverEmployment
    Property Id As Guid
    Property PostId As Guid
    Property EmploymentId As Guid
    Property EmploymentName As String
    Property EmploymentColor As Integer
    Property TimeStamp As DateTime
End Class
End Namespace
