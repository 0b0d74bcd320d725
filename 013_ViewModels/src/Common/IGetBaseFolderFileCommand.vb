' Picks a BaseFolderFile from the given base folders, with an Int32 that marks the preselected
' folder.
Imports System.Collections.Generic
Imports Models.Documents

Namespace Common
    Public Interface IGetBaseFolderFileCommand

        Function GetFile(baseFolders As IEnumerable(Of BaseFolder), preselectedBaseFolder As Int32) As BaseFolderFile

    End Interface
End Namespace
