' Creates a new document attached to a link UID and link type, building on the
' AddDocumentsViewModel workflow. InitializeAsync runs base initialization, adds one empty file
' whose extension comes from the chosen creatable type, and then loads templates. Changing the
' document type recomputes the extension and reloads templates in the background. Templates are
' files from the Word/Excel template base folders that match that extension. Selecting a template
' or toggling FromTemplate copies the template bytes into the selected document or empties it. A
' version counter drops stale template loads, and BusyOperations counts work still running.
Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Documents
Imports Models.Documents.IO
Imports ViewModels.Documents.Commands
Imports ViewModels.Services

Namespace Documents
Public Class CreateDocumentViewModel
    Inherits AddDocumentsViewModel

    ''' <summary>
    ''' These are kept alongside the copies passed to the base class. Any of them may be Nothing, so
    ''' each use is either null-conditional or guarded first.
    ''' </summary>
    Private _repository As IDocumentsUnitOfWork
    Private _services As IServicesFactory
    Private _commands As IDocumentCommandsFactory

    Public Sub New(repository As IDocumentsUnitOfWork, LinkUID As Guid, LinkTyp As AnhangLinkTypen, Optional services As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)
        MyBase.New(repository, LinkUID, LinkTyp, services, commands)
        _repository = repository
        _services = services
        _commands = commands
        ' Display names come from the enum names service. Without services, the name function
        ' returns Nothing.
        _CreatableDocumentTypes = NameValuePair(Of CreatableDocumentTypes).CreateList(Function(s) _services?.GetEnumNamesService()?.GetName(s))
    End Sub


    Private _CreatableDocumentTypes As List(Of NameValuePair(Of CreatableDocumentTypes))
    Public ReadOnly Property CreatableDocumentTypes As List(Of NameValuePair(Of CreatableDocumentTypes))
        Get
            Return _CreatableDocumentTypes
        End Get
    End Property


    ''' <summary>
    ''' Defaults to Text, so the setter's side effects run only when a different type is chosen.
    ''' </summary>
    Private _createDocumentType As CreatableDocumentTypes = ViewModels.Documents.CreatableDocumentTypes.Text
    Public Property CreateDocumentType As CreatableDocumentTypes
        Get
            Return _createDocumentType
        End Get
        Set(value As CreatableDocumentTypes)
            ' The steps run in order: notify, recompute the extension, then start a template
            ' reload. TryLoadTemplatesAsync is an Async Sub, so the setter returns before
            ' templates arrive.
            If _createDocumentType <> value Then
                _createDocumentType = value
                OnPropertyChanged
                ChangeDocumentExtension
                TryLoadTemplatesAsync
            End If

        End Set
    End Property

    Public ReadOnly Property CanGetExtension As Boolean
        Get
            Return _commands?.GetCreateDocumentTypeExtensionCommand IsNot Nothing
        End Get
    End Property


    Private Sub ChangeDocumentExtension


        If CanGetExtension Then
            ' Writes the inherited DocumentExtension.
            DocumentExtension = _commands?.GetCreateDocumentTypeExtensionCommand?.GetExtension(_createDocumentType)
        End If
    End Sub

    Private _fromTemplate As Boolean = False
    Public Property FromTemplate As Boolean
        Get
            ' Reports False whenever templates cannot be loaded, even if the user switched it on.
            ' The setter and UpdateNewDocumentTemplate use the raw field.
            Return _fromTemplate AndAlso CanLoadTemplates
        End Get
        Set(value As Boolean)
            If _fromTemplate <> value Then
                _fromTemplate = value
                OnPropertyChanged
                UpdateNewDocumentTemplate
            End If
        End Set
    End Property


    Private Function GetNewFile() As StreamFile

        ' Falls back to ".txt" without the extension command; the file is then named from the
        ' localized NewDocument text plus ".txt".
        Dim extension As String = If(CanGetExtension,_commands?.GetCreateDocumentTypeExtensionCommand?.GetExtension(_createDocumentType),".txt")

        Dim file = New StreamFile
        file.Extension = extension
        file.Filename = $"{ _services?.GetLocalizationService()?.NewDocument}{ extension}"
        file.Name = _services?.GetLocalizationService()?.NewDocument
        ' Starts with empty content, which template data may later replace.
        file.Data = {}
        Return file
    End Function

    Public Event SelectedTemplateChanged (sender as Object, [file] as Models.Documents.IO.LocalBasefolderFile)

    Public Sub OnSelectedTemplateChanged
        ' Passes the current selection, which may be Nothing.
        RaiseEvent selectedTemplateChanged(me,_selectedTemplate)
    End Sub

    Private _templates As ObservableCollection(Of LocalBasefolderFile) = New ObservableCollection(Of LocalBasefolderFile)
    public property Templates As ObservableCollection(Of LocalBasefolderFile)
        get
            return _templates
        End get
        Set(value As ObservableCollection(Of LocalBasefolderFile))
            ' Any different collection instance replaces the old one. The selection resets to its
            ' first item, or Nothing when empty, before the event fires.
            If not object.Equals(value,_templates)
                _templates = value
                OnPropertyChanged
                Me.SelectedTemplate  = _templates?.FirstOrDefault
                OnSelectedTemplateChanged
            End If
        End Set
    End property

    Private _selectedTemplate As LocalBasefolderFile
    Public Property SelectedTemplate As LocalBasefolderFile
        Get
            Return _selectedTemplate
        End Get
        Set(value As LocalBasefolderFile)
            ' IsTemplateSelected is derived from this field, so it is notified too.
            If Not Object.Equals(_selectedTemplate,value)
                _selectedTemplate = value
                OnPropertyChanged
                OnPropertyChanged(NameOf(IsTemplateSelected))
                UpdateNewDocumentTemplate
            End If
        End Set
    End Property

    Public ReadOnly Property IsTemplateSelected As Boolean
        Get
            Return _selectedTemplate IsNot Nothing
        End Get
    End Property


    Private Sub UpdateNewDocumentTemplate

        ' In template mode with a template chosen, the document takes the template's Data.
        ' Otherwise it is reset to an empty array. Nothing happens when no document is selected.
        If _fromTemplate AndAlso IsTemplateSelected AndAlso IsDocumentSelected
            SelectedDocument.Data = _selectedTemplate.Data
        ElseIf IsDocumentSelected
            SelectedDocument.Data = {}

        End If

    End Sub

    Public ReadOnly Property CanLoadTemplates As Boolean
        Get
            ' All three commands are needed: one to find base folders, one to list their files,
            ' and one to get the extension used as a filter.
            Return _commands?.GetBasefolderCommand IsNot Nothing AndAlso _commands?.GetBasefolderIOAdapter IsNot Nothing AndAlso _commands.GetCreateDocumentTypeExtensionCommand IsNot Nothing
        End Get
    End Property


    Public Async Function InitializeAsync() As Task
        ' Base initialization runs first, then the new empty file is added, and templates load
        ' last.
        Await Initialize
        Await AddDocumentAsync(GetNewFile)

        Await LoadTemplatesAsync
    End Function

    ''' <summary>
    ''' Lets property setters start a load without awaiting it. LoadTemplatesAsync catches its own
    ''' exceptions.
    ''' </summary>
    Private Async Sub TryLoadTemplatesAsync
        Await LoadTemplatesAsync
    End Sub

    ''' <summary>
    ''' Incremented by each load so that only the newest result is applied.
    ''' </summary>
    Private _templateLoadVersion As Integer = 0

    Private Async Function LoadTemplatesAsync() As Task
        Try
            BusyOperations += 1
            ' For example, if the type changes twice quickly, loads 1 and 2 start. When load 1
            ' finishes, the counter is 2, so its result is discarded.
            _templateLoadVersion += 1
            Dim loadVersion = _templateLoadVersion

            If CanLoadTemplates Then
                ' The lookup runs through Task.Factory.StartNew. _createDocumentType is read
                ' inside, so the value at run time is used.
                Dim result = Await Task.Factory.StartNew(
                Function()
                    Dim basefolders = _commands.GetBasefolderCommand.GetBaseFolders(Basisordnerfunktionen.Word_Excel_Vorlagen)
                    Dim extension = _commands.GetCreateDocumentTypeExtensionCommand?.GetExtension(_createDocumentType)
                    If basefolders IsNot Nothing AndAlso basefolders.Count>0 AndAlso Not string.IsNullOrWhiteSpace(extension)
                        ' Keeps only files whose extension matches exactly and whose Found flag is
                        ' set. The Where query is lazy and is enumerated when the collection is
                        ' built below.
                        Return _commands.GetBasefolderIOAdapter.GetFiles(basefolders).Where(Function(s) s.Extension = extension AndAlso s.Found)
                    End If
                    ' With no base folders or no extension, the result is empty, which clears
                    ' Templates and the selection.
                    Return New List(Of LocalBasefolderFile)

                End Function)
                If loadVersion = _templateLoadVersion Then
                    Me.Templates = New ObservableCollection(Of LocalBasefolderFile)(result)
                End If
            End If
        Catch ex As Exception
            ' Failures are reported through the exception handler with a localized message and are
            ' not rethrown.
            _services?.GetExceptionHandler?.HandleException(_services?.GetLocalizationService?.ErrorLoadingDocuments, ex, NameOf(LoadTemplatesAsync))
        Finally
            ' The decrement sits in Finally so the busy count stays balanced on errors.
            BusyOperations -= 1
        End Try

    End Function
End Class
End Namespace
