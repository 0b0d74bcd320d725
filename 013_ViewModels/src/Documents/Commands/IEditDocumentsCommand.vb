' Declares one command that edits the documents linked to an object, chosen by link type and id.
Imports HumanResourcesEnums

Namespace Documents.Commands
	Public Interface IEditDocumentsCommand

		Sub EditDocuments(linkTyp As AnhangLinkTypen, linkId As Guid)

	End Interface
End Namespace
