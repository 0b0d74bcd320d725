Imports Models.Common
Imports ViewModels.Common.Commands
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.Services

Namespace Common
    ''' <summary>
    ''' The RTF templates a screen offers for its texts: the template folders and the template
    ''' files found in them, through the program's template command.
    ''' </summary>
    Public Class RtfTemplateViewModel
        Inherits ViewModelBase

        Private ReadOnly _exceptionHandler As IExceptionHandler
        Private ReadOnly _localizationService As IViewModelStringsService
        Private ReadOnly _getRtfTemplatesCommand As IGetRtfTemplatesCommand
        Private ReadOnly _saveRtfCommand As ISaveRtfToFileCommand
        Private ReadOnly _loadRtfCommand As ILoadRtfFromFileCommand
        Private ReadOnly _editRtfCommand As IEditRtfTextCommand

        Public Sub New(exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService, getRtfTemplatesCommand As IGetRtfTemplatesCommand,
                       saveRtfCommand As ISaveRtfToFileCommand, loadRtfCommand As ILoadRtfFromFileCommand, editRtfCommand As IEditRtfTextCommand)
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _getRtfTemplatesCommand = getRtfTemplatesCommand
            _saveRtfCommand = saveRtfCommand
            _loadRtfCommand = loadRtfCommand
            _editRtfCommand = editRtfCommand
        End Sub

        Private _templateFolders As IList(Of RtfTemplatePath) = New List(Of RtfTemplatePath)
        Public ReadOnly Property TemplateFolders As IList(Of RtfTemplatePath)
            Get
                Return _templateFolders
            End Get
        End Property

        Private _templates As IList(Of RtfTemplateFile) = New List(Of RtfTemplateFile)
        Public ReadOnly Property Templates As IList(Of RtfTemplateFile)
            Get
                Return _templates
            End Get
        End Property

        ''' <summary>
        ''' Loads the template folders and files; without a template command both stay empty.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            If _getRtfTemplatesCommand Is Nothing Then Return
            Try
                BusyOperations += 1
                Dim loaded = Await Task.Run(Function() (If(_getRtfTemplatesCommand.GetTemplateFolders(), Enumerable.Empty(Of RtfTemplatePath)()).ToList(),
                                                        If(_getRtfTemplatesCommand.GetTemplatePaths(), Enumerable.Empty(Of RtfTemplateFile)()).ToList()))
                _templateFolders = loaded.Item1
                _templates = loaded.Item2
                OnPropertyChanged(NameOf(TemplateFolders))
                OnPropertyChanged(NameOf(Templates))
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(InitializeAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
