Imports System.IO
Imports Models.Documents.IO
Imports ViewModels.Documents.Commands
Imports ViewModels.Documents.IO

Namespace Global.FileCommands.Documents.IO
    ''' <summary>
    ''' Stores documents in the local file system: a document's file lies in its base folder's
    ''' local path, under the attachment folder of its link, then its subfolder, with its file name.
    ''' </summary>
    Public Class LocalIODocumentAdapter
        Implements IDocumentIOAdapter

        ''' <summary>
        ''' Supplies the folder name of a document's link, which GetFilePath puts between the base
        ''' folder and the subfolder.
        ''' </summary>
        Private ReadOnly _getAttachmentLinkFolderCommand As IGetAttachmentLinkFolderCommand

        Public Sub New(getAttachmentLinkFolderCommand As IGetAttachmentLinkFolderCommand)
            ' Failing here rather than on the first path lookup means every adapter that exists
            ' can build paths.
            If getAttachmentLinkFolderCommand Is Nothing Then Throw New ArgumentNullException(NameOf(getAttachmentLinkFolderCommand))
            _getAttachmentLinkFolderCommand = getAttachmentLinkFolderCommand
        End Sub

        ''' <summary>
        ''' The full file path, or Nothing without a base folder path or a file name.
        ''' </summary>
        Private Function GetFilePath(document As DocumentBase) As String
            If String.IsNullOrWhiteSpace(document.BasefolderPath) OrElse String.IsNullOrWhiteSpace(document.Filename) Then Return Nothing
            Dim linkFolder = _getAttachmentLinkFolderCommand.GetAttachmentLinkFolder(document.LinkUID, document.LinkType)
            ' Blank parts are dropped before combining, so a document without a subfolder lands
            ' directly in its link folder. For example, base "Docs", link folder "Emp", subfolder
            ' "" and file "a.pdf" give "Docs\Emp\a.pdf".
            Return Path.Combine({document.BasefolderPath, linkFolder, document.Subfolder, document.Filename} _
                                .Where(Function(s) Not String.IsNullOrWhiteSpace(s)).ToArray)
        End Function

        Public Function Save(document As DocumentBase) As Boolean Implements IDocumentIOAdapter.Save
            Dim filePath = GetFilePath(document)
            ' Returns before touching the disk when no path can be built or the document may not
            ' be stored.
            If filePath Is Nothing OrElse Not document.CanStoreDocument Then Return False
            Try
                ' CreateDirectory makes every missing folder on the path and does nothing for
                ' existing ones, so the first save under a new link or subfolder succeeds.
                Directory.CreateDirectory(Path.GetDirectoryName(filePath))
                File.WriteAllBytes(filePath, document.Data)
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return False
            End Try
        End Function

        Public Sub ReadData(document As DocumentBase) Implements IDocumentIOAdapter.ReadData
            If document.CanReadDocument Then
                ' Read errors are not caught here. DataLoaded is set only once the bytes have been
                ' read.
                document.Data = File.ReadAllBytes(GetFilePath(document))
                document.DataLoaded = True
            End If
        End Sub

        Public Function Delete(document As DocumentBase) As Boolean Implements IDocumentIOAdapter.Delete
            ' CheckExists is False both when no path can be built and when the file is absent, so
            ' deleting a missing file reports False.
            If Not CheckExists(document) Then Return False
            Try
                File.Delete(GetFilePath(document))
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return False
            End Try
        End Function

        Public Function CheckExists(document As DocumentBase) As Boolean Implements IDocumentIOAdapter.CheckExists
            Dim filePath = GetFilePath(document)
            ' The short-circuit keeps Nothing away from File.Exists.
            Return filePath IsNot Nothing AndAlso File.Exists(filePath)
        End Function

        Public Sub OpenInDefaultProgramm(document As DocumentBase) Implements IDocumentIOAdapter.OpenInDefaultProgramm
            ' Checking first means a missing file does nothing instead of reaching Process.Start.
            If CheckExists(document) Then Process.Start(GetFilePath(document))
        End Sub

    End Class
End Namespace
