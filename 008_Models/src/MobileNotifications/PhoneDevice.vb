Namespace MobileNotifications
    ''' <summary>
    ''' A phone device of an employment.
    ''' </summary>
    Public Class PhoneDevice
    End Class
End Namespace
