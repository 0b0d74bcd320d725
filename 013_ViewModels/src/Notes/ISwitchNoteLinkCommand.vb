' Declares switching a note link, given its NotizenLinkTypen value and link Guid, and returns the
' resulting LinkObject.
Imports Models.Common

Namespace Notes
Public Interface ISwitchNoteLinkCommand

    Function SwitchNoteLink(ByVal noteLinkTyp As HumanResourcesEnums.NotizenLinkTypen, ByVal noteLinkId As Guid) As LinkObject

End Interface
End Namespace
