' Drives a SmartDocx template screen for one linked record, identified by a link type and an id.
' Initialize loads template files on a background task from the SmartDocx base folders, keeping
' only files whose extension matches the link type. Assigning that list selects its first entry,
' and every selection of a non-null template starts a background merge of the template with the
' record's data source, storing the RTF result in RtfContent. SaveFile then stores that RTF as a
' document attached to the same record. Every service is optional, and each operation checks for
' its dependency or is gated by a Can property.
Imports HumanResourcesEnums
Imports Models.Documents
Imports Models.SmartDocxManagement.DataSources
Imports ViewModels.Documents.Commands
Imports ViewModels.Services
Imports ViewModels.SmartDocxManagement

Namespace Documents

Partial Public Class SmartDocxViewModel
	Inherits ViewModelBase

	''' <summary>
	''' Both services are only used through ?., so a missing one silently drops error reporting or
	''' its message.
	''' </summary>
	Private _exceptionHandler As IExceptionHandler
	Private _localizationService As IViewModelStringsService

	''' <summary>
	''' Together these pick the extension filter, the merge data source and the attachment type used
	''' when saving.
	''' </summary>
	Private _linkTyp As SmartDocxDataSourceTyp
	Private _linkId As Guid

	Public Sub New(
			linkTyp As SmartDocxDataSourceTyp,
			linkId As Guid,
			Optional exceptionHandler As IExceptionHandler = Nothing,
			Optional localizationService As IViewModelStringsService = Nothing,
			Optional getBaseFolderCommand As IGetBaseFoldersCommand = Nothing,
			Optional getEmploymentSmartDocxDataSourceCommand As IGetEmployeeSmartDocxDataSourceCommand = Nothing,
			Optional mergeSmartDocxCommand As IMergeSmartDocxCommand = Nothing,
			Optional editSmartDocxCommand As IEditSmartDocxCommand = Nothing,
			Optional getSmartDocxLinkTypExtensionCommand As IGetSmartDocxLinkTypExtensionCommand = Nothing,
			Optional addDocumentCommand As IAddDocumentsCommand = Nothing)
		_exceptionHandler = exceptionHandler
		_localizationService = localizationService
		_getBaseFolderCommand = getBaseFolderCommand
		_getSmartDocxLinkTypExtensionCommand = getSmartDocxLinkTypExtensionCommand
		_getEmploymentSmartDocxDataSourceCommand = getEmploymentSmartDocxDataSourceCommand
		_mergeSmartDocxCommand = mergeSmartDocxCommand
		_editSmartDocxCommand = editSmartDocxCommand
		_addDocumentCommand = addDocumentCommand

		_linkTyp = linkTyp
		_linkId = linkId
	End Sub

	Private _templates As List(Of File)
	Public Property Templates As List(Of File)
		Get
			Return _templates
		End Get
		Private Set
			' Lists don't override Equals, so any newly loaded list counts as a change and raises
			' the notification.
			If Equals(Value, _templates) Then
				Return
			End If
			_templates = Value
			OnPropertyChanged("Templates")

			' An empty result leaves the previous selection in place; a non-empty one selects the
			' first file, which starts a merge.
			If _templates.Count > 0 Then
				SelectedTemplate = _templates.FirstOrDefault()
			End If
		End Set
	End Property

	Private _selectedTemplate As File
	Public Property SelectedTemplate As File
		Get
			Return _selectedTemplate
		End Get
		Set
			' The dependent flags are raised here because their getters read _selectedTemplate and
			' have no setters of their own.
			If Equals(_selectedTemplate, Value) Then
				Return
			End If
			_selectedTemplate = Value
			OnPropertyChanged("SelectedTemplate")
			OnPropertyChanged("IsTemplateSelected")
			OnPropertyChanged("CanSaveFile")
			OnPropertyChanged("CanEditSmartDocx")

			' A property setter can't await, so the merge is fire-and-forget; clearing the
			' selection leaves RtfContent as it was.
			If IsTemplateSelected Then
				TryMergeTemplateAsync()
			End If
		End Set
	End Property
	Public ReadOnly Property IsTemplateSelected As Boolean
		Get
			Return _selectedTemplate IsNot Nothing
		End Get
	End Property

	Private _rtfContent As String
	Public Property RtfContent As String
		Get
			Return _rtfContent
		End Get
		Set
			If Equals(_rtfContent, Value) 	Then
				Return 
			End If
			_rtfContent = Value
			OnPropertyChanged("RtfContent")
		End Set
	End Property

	#Region "getBaseFolderCommand"
	Private _getBaseFolderCommand As IGetBaseFoldersCommand
	#End Region

	#Region "getSmartDocxLinkTypExtensionCommand"
	Private _getSmartDocxLinkTypExtensionCommand As IGetSmartDocxLinkTypExtensionCommand
	#End Region

	#Region "getEmploymentSmartDocxDataSourceCommand"
	Private _getEmploymentSmartDocxDataSourceCommand As IGetEmployeeSmartDocxDataSourceCommand
	#End Region

	#Region "loadTemplateFiles"
	''' <summary>
	''' Runs on a worker thread from LoadTemplates; with no folder command it yields an empty list,
	''' so nothing gets selected.
	''' </summary>
	Private Function LoadTemplateFiles() As IEnumerable(Of File)
		If (
			_getBaseFolderCommand Is Nothing
		) Then
			Return New List(Of File)
		End If

		Dim baseFolders = _getBaseFolderCommand?.GetBaseFolders(BasisordnerFunktionen.SmartDocx)
		Dim querriedFiles As New List(Of File)
		For Each baseFolder As BaseFolder In baseFolders
			If Not System.IO.Directory.Exists(baseFolder.LocalPath) Then
				Continue For
			End If

			' The double negative is plain equality: a file is kept when its extension equals the
			' one for _linkTyp, and every file is kept when no extension command exists.
			Dim files As IEnumerable(Of File) = System.IO.Directory.GetFiles(baseFolder.LocalPath).
					Where(Function(file) _getSmartDocxLinkTypExtensionCommand Is Nothing OrElse
					                      Not System.IO.Path.GetExtension(file) <> _getSmartDocxLinkTypExtensionCommand.GetExtension(_linkTyp)).
					Select(Function(file) New File With {
						.BaseFolderName = baseFolder.Name,
						.BaseFolderUID = baseFolder.BaseFolderUID,
						.Directory = System.IO.Path.GetDirectoryName(file),
						.Extension = System.IO.Path.GetExtension(file),
						.FileName = System.IO.Path.GetFileNameWithoutExtension(file),
						.LocalPath = file
					})
			querriedFiles.AddRange(files)
		Next
		Return querriedFiles
	End Function
	#End Region

	#Region "getSmartDocxDataSource"
	''' <summary>
	''' Only the employee link type has a data source; every other type gives Nothing, which is
	''' passed on to the merge unchanged.
	''' </summary>
	Private Function GetSmartDocxDataSource() As ISmartDocxSource
		Select Case _linkTyp
			Case SmartDocxDataSourceTyp.Mitarbeiter
				Return _getEmploymentSmartDocxDataSourceCommand?.GetEmployeeSmartDocxDataSource(_linkId)
			Case Else
				Return Nothing
		End Select
	End Function

	#End Region

	#Region "getSmartDocxCommand"
	Private _mergeSmartDocxCommand As IMergeSmartDocxCommand
	#End Region

	#Region "editSmartDocxCommand"

	Private _editSmartDocxCommand As IEditSmartDocxCommand
	#End Region

	#Region "addDocumentCommand"
	Private _addDocumentCommand As IAddDocumentsCommand
	#End Region

	#Region "getSmartDocxRtf"
	''' <summary>
	''' Only the first string the merge returns is used, e.g. a result of two strings yields just
	''' the first as the RTF.
	''' </summary>
	Private Function GetSmartDocxRtf() As String
		If _mergeSmartDocxCommand Is Nothing OrElse
				Not IsTemplateSelected Then
			Return String.Empty
		End If
		Return _mergeSmartDocxCommand.MergeSmartDocx(GetSmartDocxDataSource(), _selectedTemplate.LocalPath).FirstOrDefault()
	End Function
	#End Region

	#Region "CanEditSmartDocx"
	''' <summary>
	''' Callers should check this before EditSmartDocx, which calls the edit command without a null
	''' check.
	''' </summary>
	Public ReadOnly Property CanEditSmartDocx As Boolean
		Get
			Return _editSmartDocxCommand IsNot Nothing AndAlso
			       IsTemplateSelected
		End Get
	End Property

	#End Region

	#Region "CanSaveFile"
	''' <summary>
	''' Callers should check this before SaveFile, which calls _addDocumentCommand without a null
	''' check and reads _selectedTemplate.FileName.
	''' </summary>
	Public ReadOnly Property CanSaveFile As Boolean
		Get
			Return _addDocumentCommand IsNot Nothing AndAlso
			       IsTemplateSelected
		End Get
	End Property

	''' <summary>
	''' Encodes the RTF as UTF-8 and names it after the template, e.g. template "Offer" gives the
	''' filename "Offer.rtf".
	''' </summary>
	Public Sub SaveFile()
		If _rtfContent Is Nothing Then Return
		Using memoryStream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(_rtfContent))
			Dim streamFile As New StreamFile() With {
				.Data = memoryStream.ToArray(),
				.Extension = ".rtf",
				.Name = _selectedTemplate.FileName
			}
			streamFile.Filename = String.Format("{0}{1}", streamFile.Name, streamFile.Extension)

			' GetDocumentLinkTyp returns -20 for link types with no attachment mapping, and then
			' nothing is saved.
			Dim linkTyp As Integer = GetDocumentLinkTyp()
			If linkTyp = -20 Then Return

			_addDocumentCommand.AddDocuments(_linkId, DirectCast(linkTyp, AnhangLinkTypen), {streamFile}, False)
		End Using
	End Sub

	''' <summary>
	''' Returns Integer rather than the enum so the -20 marker can sit beside the mapped values;
	''' SaveFile casts the result back.
	''' </summary>
	Private Function GetDocumentLinkTyp() As Integer
		Select Case _linkTyp
			Case SmartDocxDataSourceTyp.Mitarbeiter : Return AnhangLinkTypen.Mitarbeiter
			Case SmartDocxDataSourceTyp.Organisationseinheit : Return AnhangLinkTypen.Organisationseinheit
			Case SmartDocxDataSourceTyp.Kundendatenblatt : Return AnhangLinkTypen.Kundendatenblatt
			Case Else : Return -20
		End Select
	End Function

	#End Region


	''' <summary>
	''' Templates stay Nothing until this is awaited, so it must run before the list is bound or
	''' used.
	''' </summary>
	Public Async Function Initialize() As Task
		Await LoadTemplates()

	End Function

	''' <summary>
	''' The busy counter goes up before the worker starts and down in Finally, so a failed load
	''' still ends the busy state. Templates is set after the await, so the selection and the merge
	''' start from the resumed context.
	''' </summary>
	Private Async Function LoadTemplates() As Task
		Try
			BusyOperations += 1
			Dim loadTemplatesTask As Task(Of List(Of File)) = Task.Factory.StartNew(Function() LoadTemplateFiles().ToList())
			Templates = Await loadTemplatesTask

		Catch e As Exception
			_exceptionHandler?.HandleException(_localizationService?.ErrorLoadingDocuments, e, "LoadTemplates")
		Finally
			BusyOperations -= 1
		End Try
	End Function

	''' <summary>
	''' Uses the same busy and error pattern as LoadTemplates, with the merge itself running on a
	''' worker thread.
	''' </summary>
	Private Async Function MergeTemplate() As Task
		Try
			BusyOperations += 1
			Dim mergeTemplateTask As Task(Of String) = Task.Factory.StartNew(Function() GetSmartDocxRtf())
			RtfContent = Await mergeTemplateTask

		Catch e As Exception
			_exceptionHandler?.HandleException(_localizationService?.ErrorMergingDocument, e, "MergeTemplate")
		Finally
			BusyOperations -= 1
		End Try
	End Function

	''' <summary>
	''' MergeTemplate handles its own exceptions, so none are left to escape this Async Sub.
	''' </summary>
	Private Async Sub TryMergeTemplateAsync()
		Await MergeTemplate()
	End Sub

	''' <summary>
	''' Reloading replaces the list and selects its first file again, which starts a new merge.
	''' </summary>
	Public Async Function AddSmartDocx() As Task
		_editSmartDocxCommand?.CreateSmartDocxAsFile(_linkTyp)
		Await LoadTemplates()

	End Function
	''' <summary>
	''' Merges again after editing so RtfContent reflects the edited template file.
	''' </summary>
	Public Async Function EditSmartDocx() As Task
		If Not IsTemplateSelected Then Return
		_editSmartDocxCommand.EditSmartDocxAsFile(_selectedTemplate.LocalPath, _linkTyp)
		Await MergeTemplate()

	End Function
End Class
End Namespace
