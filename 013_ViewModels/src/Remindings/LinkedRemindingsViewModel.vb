Imports HumanResourcesEnums
Imports Models.Remindings

Namespace Remindings
''' <summary>
''' The user's remindings of one linked object, such as a meeting or a reservation.
''' </summary>
Public Class LinkedRemindingsViewModel
    Inherits RemindingsViewModel

    Public Sub New(repository As IRemindingsRepository, Optional services As Services.IServicesFactory = Nothing)
        MyBase.New(repository, services)
    End Sub

    Public Overloads Function LoadRemindingsAsync(linkType As NotificationLinkTyp, linkId As Guid) As Task
        Return LoadAsync(Function(employmentId) Repository.GetRemindings(employmentId, linkType, linkId))
    End Function

End Class
End Namespace
