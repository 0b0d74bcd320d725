Imports Models.Documents

Namespace Documents.Commands
	''' <summary>
	''' Provides command to create an new document.
	''' </summary>
	Public Interface ICreateDocumentCommand

		''' <summary>
		''' Creates a new document with a link to the given linkUID and -type.
		''' </summary>
		''' <param name="linkTyp">The type of object to link this document to.</param>
		''' <param name="linkUID">The id of the object with linkTyp to link this document to.</param>
		''' <returns>Returns a preloaded document or nothing if no document was created.</returns>
		Function CreateDocument(linkTyp As HumanResourcesEnums.AnhangLinkTypen, linkUID As Guid) As Document

	End Interface

	''' <summary>
	''' Provides a component to create new documents.
	''' </summary>
	Public Interface ICreateDocumentCommandComponent

		''' <summary>
		''' Gets the command to create an new document.
		''' </summary>
		''' <returns>Retruns the command to create an new document.</returns>
		Function GetCreateDocumentCommand() As ICreateDocumentCommand

	End Interface

End Namespace
