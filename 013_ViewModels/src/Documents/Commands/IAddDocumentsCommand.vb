' Declares a command that adds files, given either as path strings or as stream files, to the
' object named by a link id and link type, returning a Boolean result.
Imports HumanResourcesEnums

Namespace Documents.Commands
    Public Interface IAddDocumentsCommand

        Function AddDocuments(LinkUID As Guid, LinkTyp As AnhangLinkTypen, files As IEnumerable(Of String), Optional filesAreTemp As Boolean = False) As Boolean


        Function AddDocuments(LinkUID As Guid, LinkTyp As AnhangLinkTypen, files As IEnumerable(Of StreamFile), Optional filesAreTemp As Boolean = False) As Boolean

    End Interface




End Namespace
