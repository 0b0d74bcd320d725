' Looks up base folders by function flags, by one id, by several ids, or all at once. The
' overloads with an IncludeUnavailable flag default it to False, so unavailable folders are left
' out unless asked for. A component interface supplies the command.
Imports Models.Documents
Imports HumanResourcesEnums

Namespace Documents.Commands
    Public Interface IGetBaseFoldersCommand

        Function GetBaseFolders(functions As BasisordnerFunktionen) As IEnumerable(Of BaseFolder)

        Function GetBaseFolders(Optional IncludeUnavailable As Boolean = False) As IEnumerable(Of BaseFolder)

        Function GetBaseFolder(id As Guid) As BaseFolder

        Function GetBaseFolders(ids As IEnumerable(Of Guid), Optional IncludeUnavailable As Boolean = False) As IEnumerable(Of BaseFolder)

    End Interface


    Public Interface IGetBaseFoldersCommandComponent

        Function GetGetBaseFoldersCommand() As IGetBaseFoldersCommand

    End Interface
End Namespace
