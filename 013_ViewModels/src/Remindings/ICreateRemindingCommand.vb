' Declares creating a Reminding for a NotificationLinkTyp and link Guid, returning the new object.
Imports Models.Remindings

Namespace Remindings

Public Interface ICreateRemindingCommand

    Function CreateReminding(ByVal linkType As HumanResourcesEnums.NotificationLinkTyp, ByVal linkId As Guid) As Reminding

End Interface

End Namespace
