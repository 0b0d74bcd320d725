' Saves an edited document in one of three ways: back to the path it was opened from, as a new
' attachment through the add-documents command, or through a caller-supplied fallback. Saving as
' an attachment needs SetLinks to have been called first, which CanSaveFiles reports. Errors go to
' the services' exception handler.
Imports System.IO
Imports NodaTime
Imports ViewModels.Documents.Commands
Imports ViewModels.Services

Namespace Documents
Public Class EditDocumentViewModel
    Inherits ViewModelBase

    Private _services As IServicesFactory
    Private _commands As IDocumentCommandsFactory

    Private _linkTyp As HumanResourcesEnums.AnhangLinkTypen
    Private _linkUID As Guid
    Private _linksSet As Boolean

    Private _addDocumentCommand As IAddDocumentsCommand

    Public Sub New(Optional service As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)
        _services = service
        _commands = commands
        ' Fetched once at construction. Without commands, attachment saves do nothing.
        _addDocumentCommand = commands?.GetAddDocumentCommand()
    End Sub

    Public ReadOnly Property CanSaveFiles As Boolean
        Get
            Return _linksSet
        End Get
    End Property

    Public Sub SetLinks(linkTyp As HumanResourcesEnums.AnhangLinkTypen, linkUID As Guid)
        _linkTyp = linkTyp
        _linkUID = linkUID
        _linksSet = True
    End Sub

    Public Sub SaveDocument([file] As StreamFile)

        Try
            ' This throw is caught below and reported rather than propagated.
            If Not _linksSet Then Throw New ArgumentNullException("Links must be set before saving the document")

            If File IsNot Nothing AndAlso _linksSet Then
                _addDocumentCommand?.AddDocuments(_linkUID, _linkTyp, {File}, False)

            End If

        Catch ex As Exception
            _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService?.ErrorSavingDocuments, ex, NameOf(SaveDocument))
        End Try

    End Sub

    Public Event FileSaved(sender As Object)
    Public Sub SaveDocument(DocumentName as String, Extension As String, SaveFileMethod As Action(Of String), SaveFileToStreamMethod As Action(Of Stream), SaveFileWithoutLinksMethod As Action)
        Try
            ' Opened documents are written to their path. Otherwise linked documents are
            ' serialized and attached, and anything else uses the fallback.
            If DocumentOpened Then
                SaveFileMethod.Invoke(OpenedDocument)
                RaiseEvent FileSaved(Me)
            ElseIf Not DocumentOpened AndAlso CanSaveFiles Then

                Dim data As Byte()
                ' The caller writes the document into memory, and the bytes are taken out before
                ' the stream is disposed.
                Using ms =New MemoryStream()
                    SaveFileToStreamMethod.Invoke(ms)
                    data = ms.ToArray
                End Using
                Dim file = New StreamFile
                file.Data = data
                file.Extension = Extension
                file.Name = DocumentName
                ' Joins with a dot, so "Report" and "docx" give "Report.docx". Extension should
                ' therefore be passed without a leading dot.
                file.Filename = $"{file.Name}.{file.Extension}"

                SaveDocument(file)
                ' The inner SaveDocument handles its own exceptions, so this event is raised after
                ' it returns even when that save failed.
                RaiseEvent FileSaved(Me)
            Else
                SaveFileWithoutLinksMethod.Invoke
            End If
        Catch ex As Exception
            _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService?.ErrorCreatingDocument, ex, NameOf(SaveDocument))
        End Try
    End Sub

    Public Property DocumentOpened As Boolean
    Public Property OpenedDocument As String
End Class
End Namespace
