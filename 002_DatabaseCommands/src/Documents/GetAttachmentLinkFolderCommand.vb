' Finds the documents folder stored for the record an attachment is linked to. The link type picks
' the table, either employments or customer projects, and the link ID picks the row. Each lookup
' creates its own context from the factory given to the constructor. Callers always get a string,
' empty when the type is not handled or no folder is found.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports ViewModels.Documents.Commands
Imports Exmethods

Namespace Documents
    Public Class GetAttachmentLinkFolderCommand
        Implements IGetAttachmentLinkFolderCommand

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
        End Sub

        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Function GetAttachmentLinkFolder(linkUID As Guid, linkTyp As AnhangLinkTypen) As String Implements IGetAttachmentLinkFolderCommand.GetAttachmentLinkFolder
            Dim directoryPath = String.Empty

            ' Link types other than these two are not handled and leave the path empty.
            Select Case linkTyp
                Case AnhangLinkTypen.Beschäftigungen
                    directoryPath = GetEmploymentLinkFolder(linkUID)

                Case AnhangLinkTypen.KundeProjekt
                    directoryPath = GetCustomerProjectLinkFolder(linkUID)
            End Select

            ' FirstOrDefault gives Nothing when no row matches or the stored folder is null, and
            ' this turns that into an empty string.
            Return If(directoryPath, String.Empty)
        End Function

        Private Function GetEmploymentLinkFolder(employmentUID As Guid) As String
            Using context = _contextFactory()
                Return context.ADR_BeschäftigungenSet _
                    .Where(Function(x) x.BeschäftigungUID = employmentUID) _
                    .Select(Function(x) x.DokumenteOrdner) _
                    .FirstOrDefault
            End Using
        End Function

        Private Function GetCustomerProjectLinkFolder(projectId As Guid) As String
            Using context = _contextFactory().SetAsReadOnly()

                Return context.KundenprojekteSet _
                    .Where(Function(x) x.KundenprojektUID = projectId) _
                    .Select(Function(x) x.DokumenteOrdner) _
                    ?.FirstOrDefault
            End Using
        End Function

    End Class
End Namespace
