' Gets a new attachment for the object with the given link type and id.
Namespace IO.Commands
	Public Interface ICreateAttachmentCommand

		Function GetAttachment(linkType As HumanResourcesEnums.AnhangLinkTypen,
							   linkUID As Guid) _
					As NewAttachment

	End Interface
End Namespace
