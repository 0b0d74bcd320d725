' Plain warning definition holding an Integer Id, a Guid, a title and three text fields.
Namespace CustomerManagement
Public Class WarningType
    Public Property Id As Integer
    Public Property FootText As String
    Public Property Text As String
    Public Property Text2 As String
    Public Property Title As String
    Public Property WarningTypeUID As Guid
End Class
End Namespace
