Imports Models.Common
Imports ViewModels.Common.Commands
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.Services

Namespace Common
''' <summary>
''' The RTF text templates an editor offers. InitializeAsync loads the template folders and files
''' through the templates command the program hands in; the save, load and edit commands are kept
''' for the editor that shows the templates. Without a templates command both lists stay empty.
''' </summary>
Public Class RtfTemplateViewModel
    Inherits ViewModelBase

    Private ReadOnly _exceptionHandler As IExceptionHandler
    Private ReadOnly _localizationService As IViewModelStringsService
    ''' <summary>
    ''' May be Nothing; InitializeAsync then returns before changing BusyOperations, and Folders and
    ''' Templates stay empty.
    ''' </summary>
    Private ReadOnly _getTemplatesCommand As IGetRtfTemplatesCommand

    ''' <summary>
    ''' No argument is checked: the three commands are only stored for the editor, and a null
    ''' exception handler or localization service is tolerated by the ?. calls in InitializeAsync.
    ''' </summary>
    Public Sub New(exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService, getTemplatesCommand As IGetRtfTemplatesCommand,
                   saveCommand As ISaveRtfToFileCommand, loadCommand As ILoadRtfFromFileCommand, editCommand As IEditRtfTextCommand)
        _exceptionHandler = exceptionHandler
        _localizationService = localizationService
        _getTemplatesCommand = getTemplatesCommand
        Me.SaveCommand = saveCommand
        Me.LoadCommand = loadCommand
        Me.EditCommand = editCommand
    End Sub

    Public ReadOnly Property SaveCommand As ISaveRtfToFileCommand
    Public ReadOnly Property LoadCommand As ILoadRtfFromFileCommand
    Public ReadOnly Property EditCommand As IEditRtfTextCommand

    ''' <summary>
    ''' Starts as an empty array so a binding reads an empty list, not Nothing, before loading;
    ''' InitializeAsync keeps that by assigning only non-null lists.
    ''' </summary>
    Private _folders As IEnumerable(Of RtfTemplatePath) = {}
    Public Property Folders As IEnumerable(Of RtfTemplatePath)
        Get
            Return _folders
        End Get
        Private Set(value As IEnumerable(Of RtfTemplatePath))
            _folders = value
            OnPropertyChanged()
        End Set
    End Property

    Private _templates As IEnumerable(Of RtfTemplateFile) = {}
    Public Property Templates As IEnumerable(Of RtfTemplateFile)
        Get
            Return _templates
        End Get
        Private Set(value As IEnumerable(Of RtfTemplateFile))
            _templates = value
            OnPropertyChanged()
        End Set
    End Property

    Public Async Function InitializeAsync() As Task
        If _getTemplatesCommand Is Nothing Then Return
        Try
            ' Raised inside Try and lowered in Finally, so the count returns to its former value
            ' whether loading succeeds or fails.
            BusyOperations += 1
            ' Both lists are fetched and turned into lists on one background task, so enumerating
            ' them does not block the caller; a command returning Nothing gives Nothing here
            ' instead of throwing.
            Dim loaded = Await Task.Factory.StartNew(Function() Tuple.Create(_getTemplatesCommand.GetTemplateFolders()?.ToList(), _getTemplatesCommand.GetTemplatePaths()?.ToList()))
            Folders = If(loaded.Item1, New List(Of RtfTemplatePath))
            Templates = If(loaded.Item2, New List(Of RtfTemplateFile))
        Catch ex As Exception
            _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(InitializeAsync))
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
