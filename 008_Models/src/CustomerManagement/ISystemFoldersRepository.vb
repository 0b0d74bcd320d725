Imports System.Linq.Expressions

Namespace CustomerManagement
''' <summary>
''' Defines methods to access system folder data.
''' </summary>
Public Interface ISystemFoldersRepository

    ''' <summary>
    ''' Add, Delete, DeleteRange and MarkAsChanged register changes. SaveChanges writes them and
    ''' ClearChanges drops unsaved ones.
    ''' </summary>
    Sub Add(ByVal folder As SystemFolder)

    Sub Delete(ByVal folder As SystemFolder)

    ''' <summary>
    ''' Bulk counterpart of Delete.
    ''' </summary>
    Sub DeleteRange(ByVal folders As IEnumerable(Of SystemFolder))

    Sub MarkAsChanged(ByVal folder As SystemFolder)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets a folder.
    ''' </summary>
    ''' <param name="id">The folder's unique identifier.</param>
    ''' <returns>The folder with the given identifier. If there is no folder for the given id the method returns null.</returns>
    Function GetFolder(ByVal id As Guid) As SystemFolder

    ''' <summary>
    ''' Gets all folders for systems.
    ''' </summary>
    ''' <param name="systemIds">The system's unique identifiers.</param>
    ''' <returns>Returns the found folders.</returns>
    Function GetFolders(ByVal systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemFolder)

End Interface
End Namespace
