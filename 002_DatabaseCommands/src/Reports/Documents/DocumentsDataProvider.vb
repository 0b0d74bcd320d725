' Loads attachment documents for a report from the selected ids and adds each one's base folder
' and locally read file data. The repository supplies the attachments and the base folder command
' resolves their folders in one batch. The local IO adapter checks whether files exist and reads
' their content, and all three helpers are built in the constructor from the same context factory.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Documents
Imports Models.Documents.IO
Imports ViewModels.Common.Commands
Imports ViewModels.Reports

Namespace Reports.Documents
Public Class DocumentsDataProvider
    Implements IReportDataProvider(Of IDocumentsFilterResolver, Document)

    Private _repository As Repositories.Documents.AttachmentsRepository
    Private _localIODocumentAdapter As FileCommands.Documents.IO.LocalIODocumentAdapter
    Private _getBasefolderCommand As Global.DatabaseCommands.Documents.Commands.GetBaseFolderCommand

    Public Sub New(contextFactory As Func(Of Entities), localBaseFolderCommand As IGetLocalBaseFolderPathCommand)
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _repository = New Repositories.Documents.AttachmentsRepository(contextFactory)
        _localIODocumentAdapter = New FileCommands.Documents.IO.LocalIODocumentAdapter(
            New Global.DatabaseCommands.Documents.GetAttachmentLinkFolderCommand(contextFactory)
        )
        _getBasefolderCommand = New Global.DatabaseCommands.Documents.Commands.GetBaseFolderCommand(contextFactory,
                                                                                                    localBaseFolderCommand)
    End Sub
    Public Function GetData(filter As IDocumentsFilterResolver) As IEnumerable(Of Document) Implements IReportDataProvider(Of IDocumentsFilterResolver, Document).GetData
        If filter.SelectedItems Is Nothing OrElse filter.SelectedItems.Count = 0 Then Return {}
        Try
            Dim ids = filter.SelectedItems.Cast(Of Guid)
            Dim attachments = _repository.GetAttachments(ids)

            ' Folder ids are collected from every attachment that has one, resolved in one call
            ' and keyed by BaseFolderUID; a duplicate key makes ToDictionary throw, and the Catch
            ' turns that into an empty result.
            Dim baseFolders = _getBasefolderCommand?.GetBaseFolders(attachments _
                                                                   .Where(Function(s) s.BasefolderUID.HasValue) _
                                                                   .Select(Function(s) s.BasefolderUID.Value),
                                                                   True) _
                                                  .ToDictionary(Function(s) s.BaseFolderUID, Function(s) s)

            Dim selectFolder = Function(s As DocumentBase) If(_localIODocumentAdapter?.CheckExists(s), False)

            Dim bf As BaseFolder = Nothing
            For Each a In attachments
                ' Attachments without a folder id, or whose folder was not returned, stay in the
                ' result without folder data; of three attachments with folder X, no folder and
                ' unknown folder Y, only the first gets folder data, yet all three are returned.
                If a.BasefolderUID.HasValue AndAlso baseFolders.TryGetValue(a.BasefolderUID.Value, bf) Then
                    a.SetRequiredData(bf, selectFolder)
                    _localIODocumentAdapter.ReadData(a)
                End If
            Next

            Return attachments
        Catch
            Return {}
        End Try
    End Function
End Class
End Namespace
