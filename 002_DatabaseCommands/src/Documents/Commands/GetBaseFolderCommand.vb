' Turns base-folder records from the database into BaseFolder models paired with the local path
' that this machine resolves for each one. The constructor builds a BaseFoldersRepository from the
' context factory and keeps the local-path command. Every lookup runs the same pipeline: query the
' repository, resolve a local path from each record's Number, test that path on disk, then copy
' the record's fields into a new BaseFolder. The overloads differ only in which query selects the
' records and whether folders without a usable local path are kept.
Imports System.IO
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Documents
Imports Repositories.Documents
Imports StringMethods
Imports ViewModels.Common.Commands
Imports ViewModels.Common.Queries
Imports ViewModels.Documents.Commands
Imports ViewModels.Common
Namespace Documents.Commands
''' <summary>
'''     Base Class For base directory management
''' </summary>
Public Class GetBaseFolderCommand
    Implements IGetBaseFoldersCommand


    Sub New(ByVal contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities), ByVal localBaseFolderCommand As IGetLocalBaseFolderPathCommand)
        ' Both arguments are checked before anything is built, so a constructed instance always
        ' holds a repository and a local-path command.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        If localBaseFolderCommand Is Nothing Then Throw New ArgumentNullException(NameOf(localBaseFolderCommand))
        ' The repository is created here from the factory rather than injected, so every lookup in
        ' this class goes through this one BaseFoldersRepository.
        _repository = New BaseFoldersRepository(contextFactory)
        _localBaseFolderCommand = localBaseFolderCommand
    End Sub

    Private _repository As BaseFoldersRepository

    Private _localBaseFolderCommand As IGetLocalBaseFolderPathCommand

    ''' <summary>Returns Basefolder list with given BasefolderFunctions</summary>
    ''' <param name="functions"></param>
    ''' <returns></returns>
    ''' <inheritdoc />
    Public Function GetBaseFolders(ByVal functions As BasisordnerFunktionen) As IEnumerable(Of BaseFolder) Implements IGetBaseFoldersCommand.GetBaseFolders
        ' After the constructor's checks this guard cannot fire, but it returns an empty array
        ' instead of Nothing.
        If _repository Is Nothing OrElse _localBaseFolderCommand Is Nothing Then Return {}
        ' A folder is kept only if its local path is non-blank, exists on disk and is not exactly
        ' "\". A bare "\" is dropped even when Directory.Exists accepts it. Every folder that
        ' survives therefore gets LocalPathAvailable True.
        Return _repository.GetFolders(New GetBaseFoldersByFunctionQuery(functions)) _
            .Select(Function(x) New With {x, .local = _localBaseFolderCommand.GetLocalPath(x.Number)}).Where(Function(e) Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local) AndAlso e.local <> "\") _
            .Select(Function(e) New BaseFolder With {
                .AssignedFunctions = e.x.AssignedFunctions,
                .BaseFolderUID = e.x.BaseFolderUID,
                .DefaultPath = e.x.DefaultPath,
                .LocalPath = e.local,
                .Name = e.x.Name,
                .Number = e.x.Number,
                .LocalPathAvailable = True
            })
    End Function

    ''' <summary>
    ''' Returns the list of Basefolders
    ''' </summary>
    ''' <inheritdoc />
    Public Function GetBaseFolders(Optional ByVal IncludeUnavailable As Boolean = False) As IEnumerable(Of BaseFolder) Implements IGetBaseFoldersCommand.GetBaseFolders
        If _repository Is Nothing OrElse _localBaseFolderCommand Is Nothing Then Return {}
        ' With IncludeUnavailable False this filters like the function overload. With True every
        ' record is kept, and LocalPathAvailable is computed per folder. For example, a folder
        ' whose resolved path is empty is returned with LocalPathAvailable False instead of being
        ' dropped.
        Return _repository.GetFolders() _
            .Select(Function(x) New With {x, .local = _localBaseFolderCommand.GetLocalPath(x.Number)}).Where(Function(e) IncludeUnavailable OrElse (Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local) AndAlso e.local <> "\")) _
            .Select(Function(e) New BaseFolder With {
                .AssignedFunctions = e.x.AssignedFunctions,
                .BaseFolderUID = e.x.BaseFolderUID,
                .DefaultPath = e.x.DefaultPath,
                .LocalPath = e.local,
                .Name = e.x.Name,
                .Number = e.x.Number,
                .LocalPathAvailable = (Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local))
            })

    End Function

    ''' <inheritdoc />
    Public Function GetBaseFolders(ByVal ids As IEnumerable(Of Guid), Optional ByVal IncludeUnavailable As Boolean = False) As IEnumerable(Of BaseFolder) Implements IGetBaseFoldersCommand.GetBaseFolders
        ' Unlike the other list overloads, this guard returns Nothing rather than an empty
        ' sequence.
        If _repository Is Nothing OrElse _localBaseFolderCommand Is Nothing Then Return Nothing
        ' The ids are passed straight into GetBasefoldersByIdsQuery. The filter and the
        ' LocalPathAvailable rule are the same as in the parameterless overload.
        Return _repository.GetFolders(New GetBasefoldersByIdsQuery(ids)) _
            .Select(Function(x) New With {x, .local = _localBaseFolderCommand.GetLocalPath(x.Number)}).Where(Function(e) IncludeUnavailable OrElse (Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local) AndAlso e.local <> "\")) _
            .Select(Function(e) New BaseFolder With {
                .AssignedFunctions = e.x.AssignedFunctions,
                .BaseFolderUID = e.x.BaseFolderUID,
                .DefaultPath = e.x.DefaultPath,
                .LocalPath = e.local,
                .Name = e.x.Name,
                .Number = e.x.Number,
                .LocalPathAvailable = (Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local))
            })
    End Function

    ''' <summary>
    ''' Gets the Basefolder item for the given id
    ''' </summary>
    ''' <param name="id">The Id</param>
    ''' <returns></returns>
    ''' <inheritdoc />
    Public Function GetBaseFolder(id As Guid) As BaseFolder Implements IGetBaseFoldersCommand.GetBaseFolder
        If _repository Is Nothing OrElse _localBaseFolderCommand Is Nothing Then Return Nothing
        ' Folders without a usable local path are always filtered out here. So FirstOrDefault
        ' returns Nothing both when the id has no record and when its local path is blank, missing
        ' on disk or "\".
        Return _repository.GetFolders(New GetBaseFolderByIdQuery(id)) _
            .Select(Function(x) New With {x, .local = _localBaseFolderCommand.GetLocalPath(x.Number)}).Where(Function(e) Not String.IsNullOrWhiteSpace(e.local) AndAlso Directory.Exists(e.local) AndAlso e.local <> "\") _
            .Select(Function(e) New BaseFolder With {
                .AssignedFunctions = e.x.AssignedFunctions,
                .BaseFolderUID = e.x.BaseFolderUID,
                .DefaultPath = e.x.DefaultPath,
                .LocalPath = e.local,
                .Name = e.x.Name,
                .Number = e.x.Number,
                .LocalPathAvailable = True
            }).FirstOrDefault
    End Function

End Class
End Namespace
