' Declares add, delete and change marking for base folders, with ClearChanges and SaveChanges.
' Folders are listed either all at once or filtered through an IQuery.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Documents
Public Interface IBaseFoldersRepository
    Sub Add(ByVal folder As BaseFolder)

    Sub Delete(ByVal folder As BaseFolder)

    Sub MarkAsChanged(ByVal folder As BaseFolder)

    Sub ClearChanges()

    Sub SaveChanges()

    Function GetFolders() As IEnumerable(Of BaseFolder)

    Function GetFolders(ByVal query As IQuery(Of BaseFolder)) As IEnumerable(Of BaseFolder)
End Interface
End Namespace
