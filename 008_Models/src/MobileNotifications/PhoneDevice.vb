Namespace MobileNotifications
    ''' <summary>
    ''' A phone device of an employment.
    ''' </summary>
    <Obsolete("Nicht mehr verwenden")>
    Public Class PhoneDevice
    End Class
End Namespace
