' Factory for the documents module. It returns base folder commands, the file, document and base
' folder IO adapters from Documents.IO, and the document creation commands. It also hands out the
' shared category-group and hashed-password commands. Several component interfaces in this
' document return the same command types, so either route reaches a command of the same interface.
Imports Models.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Documents.Basefolders
Imports ViewModels.Documents.Commands
Imports ViewModels.Documents.IO

Namespace Documents
    Public Interface IDocumentCommandsFactory

        Function GetBasefolderCommand() As IGetBaseFoldersCommand
        Function GetSelectBasefolderCommand() As ISelectBasefolderCommand
        Function GetAttachmentLinkFolderCommand() As IGetAttachmentLinkFolderCommand

        Function GetFileIOAdapter() As IFileIOAdapter

        Function GetDocumentIOAdapter() As IDocumentIOAdapter
        Function GetBasefolderIOAdapter() As IBasefolderIOAdapter
        Function GetAddDocumentCommand() As IAddDocumentsCommand
        Function GetCreateDocumentCommand() As ICreateDocumentCommand

        Function GetCreateDocumentTypeExtensionCommand() As IGetCreateDocumentTypeExtensionCommand
        Function GetCreateEmploymentSmartDocxCommand() As ICreateEmploymentSmartDocxCommand
        ''' <summary>
        ''' Named like an edit command, but it returns the category and group selection command.
        ''' </summary>
        Function EditCategoryGroupCommand() As ISelectCategoryGroupCommand
        Function GetGetHashedPasswordCommand() As IGetNewHashedPasswordCommand

    End Interface
End Namespace
