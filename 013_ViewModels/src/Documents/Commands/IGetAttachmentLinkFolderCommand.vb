' Resolves a folder path string for a link id and link type; a component interface hands out that
' command.
Namespace Documents.Commands
	Public Interface IGetAttachmentLinkFolderCommand
		Function GetAttachmentLinkFolder(linkUID As Guid, linkTyp As HumanResourcesEnums.AnhangLinkTypen) As String
	End Interface

	Public Interface IGetAttachmentLinkFolderCommandComponent
		Function GetGetAttachmentLinkFolderCommand() As IGetAttachmentLinkFolderCommand
	End Interface
End Namespace
