' Bundles the services a product assistant uses: on top of IServicesFactory it adds user
' notifications and an options source with a settable access token, customer id, contact email and
' downloads folder.
Namespace Services.ProductAssistant
    Public Interface IOptionsService
        Property AccessToken As String
        Function GetCustomerId() As Integer
        Function GetContactEmail() As String
        Function GetDownloadsFolder() As String
    End Interface

    Public Interface IProductAssistantServices
        Inherits IServicesFactory
        ReadOnly Property NotificationService As IUserNotificationService
        ReadOnly Property Options As IOptionsService
    End Interface
End Namespace
