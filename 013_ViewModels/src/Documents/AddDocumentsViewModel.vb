' Holds the state behind a dialog that turns files, given either as paths or as streams, into new
' attachment documents linked to one entity, lets the user edit each document's metadata, and
' saves them. Added documents get defaults (first category, group and base folder), are registered
' in the repository's Attachments and in the Documents collection, and the first new one becomes
' selected; every Document* property reads and writes through that selection. Initialize must run
' first: it loads the link subfolder, adds the preset files, builds the root folder from the
' selected document's base folder plus the link subfolder, then loads the base folder list. Slow
' calls run on worker threads through Task.Factory.StartNew, and BusyOperations counts the
' operations in progress. SaveAsync writes each document through the document IO adapter, drops
' failures from the repository and commits once.
Imports System.Collections.ObjectModel
Imports System.IO
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.Documents
Imports Models.Documents.IO
Imports ViewModels.Documents.Basefolders
Imports ViewModels.Documents.Commands
Imports ViewModels.Services

Namespace Documents

    ''' <summary>
    ''' Datenkontext für "AddDocumentsView"
    ''' </summary>
    Partial Public Class AddDocumentsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Chooses which source Initialize reads through GetFilesFromPreset: the path list, the
        ''' stream list, or nothing at all.
        ''' </summary>
        Private Enum InitializationTyp
            DoNothing
            CreateFilesFromPath
            CreateFilesFromStreams
        End Enum

        ''' <summary>
        ''' Repository die die Daten (Dokumente, BaseFolders etc.) bereit stellt.
        ''' </summary>
        Private ReadOnly _repository As IDocumentsUnitOfWork

        ''' <summary>
        ''' Liefert Basisklassenservices
        ''' </summary>
        Private ReadOnly _services As IServicesFactory

        ''' <summary>
        ''' Liefert Befehle für das IO.
        ''' </summary>
        Private ReadOnly _commands As IDocumentCommandsFactory

        ''' <summary>
        ''' Der Verlinkungsschlüssel.
        ''' </summary>
        Private ReadOnly _linkUID As Guid

        ''' <summary>
        ''' Der Verlinkungstyp.
        ''' </summary>
        Private ReadOnly _linkTyp As AnhangLinkTypen

        ''' <summary>
        ''' Ermittelt welche Daten initial hinzugefügt werden.
        ''' </summary>
        Private ReadOnly _initializationTyp As InitializationTyp

        ''' <summary>
        ''' Dateien die hinzugefügt werden sollen bei der Initialisierung
        ''' </summary>
        Private ReadOnly _files As IEnumerable(Of String)

        ''' <summary>
        ''' Dateien die aus IFiles bei der Initialisierung hinzugefügt werden.
        ''' </summary>
        Private ReadOnly _fileStreams As IEnumerable(Of StreamFile)

        ''' <summary>
        ''' Liefert die Basefolder.
        ''' </summary>
        Public ReadOnly Property BaseFolders As SelectBasefolderViewModel

        ''' <summary>
        ''' Erzeugt eine neue Instanz von <see cref="AddDocumentsViewModel"/>
        ''' </summary>
        ''' <param name="repository">Das Repository für den Zugriff auf die Daten. Kann nicht null sein!</param>
        ''' <param name="LinkUID">Der Schlüssel der Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="LinkTyp">Die Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="Files">Liste der Dokumente die hinzugef+gt aufzunehmen sind.</param>
        ''' <param name="commands">Die ausführende Einheit.</param>
        Public Sub New(repository As IDocumentsUnitOfWork, LinkUID As Guid, LinkTyp As AnhangLinkTypen, Files As IEnumerable(Of String), Optional services As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)

            ' Each linking constructor first runs the repository constructor, which validates
            ' repository and builds Visibilities; the read-only link fields can still be assigned
            ' afterwards because this is still construction.
            Me.New(repository, services, commands)
            _linkUID = LinkUID
            _linkTyp = LinkTyp
            _files = Files
            ' The initialization type decides which of _files or _fileStreams GetFilesFromPreset
            ' uses; the other field stays Nothing.
            _initializationTyp = InitializationTyp.CreateFilesFromPath
            ' This instance, not the one built by the chained constructor, is the one BaseFolders
            ' exposes, and the handler is attached to it here.
            _BaseFolders = New SelectBasefolderViewModel(_commands, _services)
            AddHandler BaseFolders.SelectedBaseFolderChanged, AddressOf HandleSelectedBasefolderChanged
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz von <see cref="AddDocumentsViewModel"/>
        ''' </summary>
        ''' <param name="repository">Das Repository für den Zugriff auf die Daten. Kann nicht null sein!</param>
        ''' <param name="LinkUID">Der Schlüssel der Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="LinkTyp">Die Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="Files">Liste der Dokumente die hinzugef+gt aufzunehmen sind.</param>
        ''' <param name="commands">Die ausführende Einheit.</param>
        Public Sub New(repository As IDocumentsUnitOfWork, LinkUID As Guid, LinkTyp As AnhangLinkTypen, Files As IEnumerable(Of StreamFile), Optional services As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)

            Me.New(repository, services, commands)
            _linkUID = LinkUID
            _linkTyp = LinkTyp
            ' Stream files are handed to AddDocumentsAsync unchanged, without being read through
            ' the file IO adapter, so they are not added to _localLoadedFiles.
            _fileStreams = Files
            _initializationTyp = InitializationTyp.CreateFilesFromStreams
            _BaseFolders = New SelectBasefolderViewModel(_commands, _services)
            AddHandler BaseFolders.SelectedBaseFolderChanged, AddressOf HandleSelectedBasefolderChanged
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz von <see cref="AddDocumentsViewModel"/>
        ''' </summary>
        ''' <param name="repository">Das Repository für den Zugriff auf die Daten. Kann nicht null sein!</param>
        ''' <param name="LinkUID">Der Schlüssel der Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="LinkTyp">Die Entity zu der die Dokumente zugeordnet werden.</param>
        ''' <param name="commands">Die ausführende Einheit.</param>
        Public Sub New(repository As IDocumentsUnitOfWork, LinkUID As Guid, LinkTyp As AnhangLinkTypen, Optional services As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)

            Me.New(repository, services, commands)
            _linkUID = LinkUID
            _linkTyp = LinkTyp
            ' With DoNothing, GetFilesFromPreset yields Nothing and Initialize adds no documents;
            ' files can be added later through AddDocumentsAsync or AddDocumentAsync.
            _initializationTyp = InitializationTyp.DoNothing
            _BaseFolders = New SelectBasefolderViewModel(_commands, _services)
            AddHandler BaseFolders.SelectedBaseFolderChanged, AddressOf HandleSelectedBasefolderChanged
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz von <see cref="AddDocumentsViewModel"/>
        ''' </summary>
        ''' <param name="repository">Das Repository für den Zugriff auf die Daten. Kann nicht null sein!</param>
        ''' <param name="commands">Einheit um IO Operationen auszuführen.</param>
        ''' <param name="services">Bietet Zugriff auf Basisklassen.</param>
        Public Sub New(repository As IDocumentsUnitOfWork, Optional services As IServicesFactory = Nothing, Optional commands As IDocumentCommandsFactory = Nothing)

            ' Only repository is checked; services and commands may be Nothing. Most uses go
            ' through ?. and the direct ones sit behind a Can* check, so a missing factory shows
            ' up as a disabled Can* property rather than an exception.
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            _repository = repository
            _services = services
            _commands = commands

            'Core-Extensions übergeben.
            SetServices(services)

            ' Builds the visibility list for Sichtbarkeitslevel through NameValuePair.CreateList,
            ' naming each value with the enum-name service; when services is Nothing the lambda
            ' returns Nothing.
            _Visibilities = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(s As Sichtbarkeitslevel) services?.GetEnumNamesService()?.GetName(s))
            _BaseFolders = New SelectBasefolderViewModel(_commands, _services)
            AddHandler BaseFolders.SelectedBaseFolderChanged, AddressOf HandleSelectedBasefolderChanged
        End Sub

        ''' <summary>
        ''' Liefert die Sichtbarkeitslevel.
        ''' </summary>
        Public ReadOnly Property Visibilities As List(Of NameValuePair(Of Sichtbarkeitslevel))

#Region "Documents"
        ''' <summary>
        ''' Raised after every edit that goes through OnDocumentChanged and after copying
        ''' properties; adding or removing documents does not raise it.
        ''' </summary>
        Public Event DocumentsChanged(sender As Object, e As EventArgs)

        Private Sub OnDocumentsChanged()
            RaiseEvent DocumentsChanged(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' AddDocumentsAsync and RemoveDocument change this collection in place, so the view learns
        ''' of added or removed documents through the ObservableCollection's own events.
        ''' </summary>
        Private _documents As New ObservableCollection(Of Document)

        Public Property Documents As ObservableCollection(Of Document)
            Get
                Return _documents
            End Get
            Private Set(value As ObservableCollection(Of Document))
                ' Swapping the collection also resets the selection to its first document, or to
                ' Nothing for an empty or Nothing collection.
                If Not Equals(_documents, value) Then
                    _documents = value
                    OnPropertyChanged()
                    SelectedDocument = value?.FirstOrDefault
                End If
            End Set
        End Property

#End Region

#Region "Selected Document"

        Public Event SelectedDocumentChanged(sender As Object, document As Document)

        Public Sub OnSelectedDocumentChanged()
            RaiseEvent SelectedDocumentChanged(Me, _selectedDocument)
        End Sub

        Private _selectedDocument As Document

        Public Property SelectedDocument As Document
            Get
                Return _selectedDocument
            End Get
            Set(value As Document)
                ' Every Document* property reads from the selection, so a new selection
                ' re-announces all of them and the Can* flags that depend on IsDocumentSelected
                ' before SelectedDocumentChanged is raised last.
                If Not Equals(_selectedDocument, value) Then
                    _selectedDocument = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(IsDocumentSelected))
                    OnPropertyChanged(NameOf(DocumentName))
                    OnPropertyChanged(NameOf(DocumentComment))
                    OnPropertyChanged(NameOf(DocumentCategoryName))
                    OnPropertyChanged(NameOf(DocumentGroupName))
                    OnPropertyChanged(NameOf(DocumentCategoryGroupName))
                    OnPropertyChanged(NameOf(DocumentNote))
                    OnPropertyChanged(NameOf(DocumentPassword))
                    OnPropertyChanged(NameOf(DocumentValidFrom))
                    OnPropertyChanged(NameOf(DocumentValidTo))
                    OnPropertyChanged(NameOf(DocumentVisibility))
                    OnPropertyChanged(NameOf(DocumentBasefoldername))
                    OnPropertyChanged(NameOf(DocumentFilename))
                    OnPropertyChanged(NameOf(DocumentExtension))
                    OnPropertyChanged(NameOf(DocumentSubfolder))
                    OnPropertyChanged(NameOf(CanCopyProperties))
                    OnPropertyChanged(NameOf(CanRemoveDocument))
                    OnPropertyChanged(NameOf(CanSetPassword))
                    OnPropertyChanged(NameOf(CanSelectCategoryGroup))
                    OnSelectedDocumentChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property IsDocumentSelected As Boolean
            Get
                Return _selectedDocument IsNot Nothing
            End Get
        End Property

        Public Property DocumentName As String
            Get
                ' With no selection the name reads as an empty string, while the other text
                ' getters below return Nothing in that case.
                If Not IsDocumentSelected Then Return String.Empty
                Return _selectedDocument.Name
            End Get
            Set(value As String)
                ' The setter writes into the selected Document itself; without a selection the
                ' value is dropped silently.
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Name, value) Then
                    _selectedDocument.Name = value
                    ' CallerMemberName makes OnDocumentChanged announce DocumentName here; the
                    ' filename is rebuilt afterwards so it follows the new name.
                    OnDocumentChanged()
                    UpdateFileName()
                End If
            End Set
        End Property

        Private Sub UpdateFileName()
            ' Filename is always Name followed directly by Extension, e.g. Name "Vertrag" and
            ' Extension ".pdf" give "Vertrag.pdf"; any dot must therefore already be part of
            ' Extension.
            _selectedDocument.Filename = $"{_selectedDocument.Name}{_selectedDocument.Extension}"
            OnPropertyChanged(NameOf(DocumentFilename))
            OnPropertyChanged(NameOf(DocumentExtension))
        End Sub

        Public ReadOnly Property DocumentFilename As String
            Get
                Return _selectedDocument?.Filename
            End Get
        End Property

        Public Property DocumentExtension As String
            Get
                Return _selectedDocument?.Extension
            End Get
            Set(value As String)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Extension, value) Then
                    ' Changing the extension raises PropertyChanged and rebuilds the filename, but
                    ' it does not go through OnDocumentChanged, so MarkAsChanged is not called and
                    ' DocumentsChanged is not raised from here.
                    _selectedDocument.Extension = value
                    OnPropertyChanged()
                    UpdateFileName()
                End If
            End Set
        End Property

        Public ReadOnly Property DocumentCategoryName As String
            Get
                Dim categoryId = _selectedDocument?.CategoryUID
                ' A CategoryUID of Nothing covers both "no selection" and "document without
                ' category"; both cases show the localized no-category text.
                If categoryId Is Nothing Then
                    Return _services?.GetLocalizationService()?.NoCategoryLongName
                End If
                Return _selectedDocument?.CategoryName
            End Get
        End Property

        Public ReadOnly Property DocumentGroupName As String
            Get
                ' Same rule as for the category: no selection or no GroupUID gives the localized
                ' no-group text.
                Dim groupId = _selectedDocument?.GroupUID
                If groupId Is Nothing Then
                    Return _services?.GetLocalizationService()?.NoGroupLongName
                End If
                Return _selectedDocument?.GroupName
            End Get
        End Property

        Public ReadOnly Property DocumentCategoryGroupName As String
            Get
                ' Joins the two names above, e.g. category "Verträge" with no group gives
                ' "Verträge / " followed by the localized no-group text.
                Return $"{DocumentCategoryName} / {DocumentGroupName}"
            End Get
        End Property

        Public Property DocumentComment As String
            Get
                Return _selectedDocument?.Comment
            End Get
            Set(value As String)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Comment, value) Then
                    _selectedDocument.Comment = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        Public Property DocumentNote As String
            Get
                Return _selectedDocument?.Note
            End Get
            Set(value As String)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Note, value) Then
                    _selectedDocument.Note = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        Public Property DocumentVisibility As Sichtbarkeitslevel
            Get
                ' With no selection, the visibility reads as Jeder.
                Return If(_selectedDocument?.Visibility, Sichtbarkeitslevel.Jeder)
            End Get
            Set(value As Sichtbarkeitslevel)
                ' Like the other editable Document* setters, an unchanged value or a missing
                ' selection does nothing, so no change is reported to the repository.
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Visibility, value) Then
                    _selectedDocument.Visibility = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property DocumentPassword As String
            Get
                Return _selectedDocument?.Password
            End Get
        End Property

        Public Property DocumentValidFrom As Date?
            Get
                Return _selectedDocument?.ValidFrom
            End Get
            Set(value As Date?)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.ValidFrom, value) Then
                    _selectedDocument.ValidFrom = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clearing goes through the setter, so a removed date is marked as a change like any edit;
        ''' without a selection it has no effect.
        ''' </summary>
        Public Sub RemoveValidFrom()
            DocumentValidFrom = Nothing
        End Sub

        Public Property DocumentValidTo As Date?
            Get
                Return _selectedDocument?.ValidTo
            End Get
            Set(value As Date?)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.ValidTo, value) Then
                    _selectedDocument.ValidTo = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as RemoveValidFrom, for the end date.
        ''' </summary>
        Public Sub RemoveValidTo()
            DocumentValidTo = Nothing
        End Sub

        Public Property DocumentSubfolder As String
            Get
                Return _selectedDocument?.Subfolder
            End Get
            Set(value As String)
                If IsDocumentSelected AndAlso Not Equals(_selectedDocument.Subfolder, value) Then
                    _selectedDocument.Subfolder = value
                    OnDocumentChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property DocumentBasefoldername As String
            Get
                Return _selectedDocument?.BasefolderName
            End Get
        End Property

        ''' <summary>
        ''' Central path for edits of the selected document: it marks the document as changed in
        ''' Attachments, raises PropertyChanged for the calling property (filled by CallerMemberName
        ''' unless a name is passed) and then DocumentsChanged. Without a selection it does nothing.
        ''' </summary>
        Private Sub OnDocumentChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If IsDocumentSelected Then
                _repository.Attachments.MarkAsChanged(_selectedDocument)
                OnPropertyChanged(propertyName)
                OnDocumentsChanged()
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Read by SaveAsync on its worker thread; when True, each successfully saved document has
        ''' its local origin file deleted.
        ''' </summary>
        Private _removeExistingFile As Boolean

        ''' <summary>
        ''' Liefert oder legt fest ob bestehende Lokale Kopien entfernt werden sollen.
        ''' </summary>
        Public Property RemoveExistingFile As Boolean
            Get
                Return _removeExistingFile
            End Get
            Set(value As Boolean)
                If _removeExistingFile <> value Then
                    _removeExistingFile = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reacts to a choice in BaseFolders by copying name, path and UID to the selected document
        ''' only; the other documents keep their own base folder.
        ''' </summary>
        Private Sub HandleSelectedBasefolderChanged(sender As Object, basefolder As BaseFolder)
            If basefolder IsNot Nothing AndAlso IsDocumentSelected Then
                With _selectedDocument
                    .BasefolderName = basefolder.Name
                    .BasefolderPath = basefolder.LocalPath
                    .BasefolderUID = basefolder.BaseFolderUID
                End With
                OnDocumentChanged(NameOf(DocumentBasefoldername))
                ' TryLoadRootfolderAsync is an Async Sub, so this handler returns before the root
                ' folder is rebuilt; errors are handled inside LoadRootfolderAsync.
                TryLoadRootfolderAsync()
            End If
        End Sub

        ''' <summary>
        ''' Set by LoadLinkSubfolder during Initialize; GetRootFolderAsync reads the backing field
        ''' to append it to the base folder's local path.
        ''' </summary>
        Public Property LinkSubfolder As String
            Get
                Return _linkSubfolder
            End Get
            Private Set(value As String)
                If Not Equals(_linkSubfolder, value) Then
                    _linkSubfolder = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Replaced only when a non-empty root path is found; otherwise the previous directory
        ''' stays in place.
        ''' </summary>
        Public ReadOnly Property RootFolder As IDirectory
            Get
                Return _rootFolder
            End Get
        End Property

        Public ReadOnly Property HasRootFolder As Boolean
            Get
                Return _rootFolder IsNot Nothing
            End Get
        End Property

        Private _linkSubfolder As String

        ''' <summary>
        ''' Liefert oder legt fest ob Dokumente hinzugefügt werden können.
        ''' </summary>
        Public ReadOnly Property CanAddFiles As Boolean
            Get
                ' Adding needs a base folder command, which supplies the default base folder, and
                ' a current employment id, because AddDocumentsAsync reads that id with .Value as
                ' CreatorUID.
                Return _commands?.GetBasefolderCommand() IsNot Nothing AndAlso _services?.GetEnvironmentProvider()?.GetUserEmploymentId() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanRemoveDocument As Boolean
            Get
                Return IsDocumentSelected
            End Get
        End Property

        ''' <summary>
        ''' Removes the document from the repository and the list; the next selection is the first
        ''' remaining document or Nothing, and the selection setter re-announces CanCopyProperties,
        ''' which depends on the count.
        ''' </summary>
        Public Sub RemoveDocument()
            If CanRemoveDocument Then
                _repository.Attachments.Delete(_selectedDocument)
                _documents.Remove(_selectedDocument)
                SelectedDocument = _documents.FirstOrDefault
            End If
        End Sub

        ''' <summary>
        ''' Liefert oder legt fest ob die Dokumente gespeichert werden können (Laufendes IO gerade zulässig?).
        ''' </summary>
        Public ReadOnly Property CanSaveDocuments As Boolean
            Get
                ' Only the presence of a document IO adapter is checked; SaveAsync relies on this
                ' before calling the adapter without ?..
                Return _commands?.GetDocumentIOAdapter() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Liefert oder legt fest ob die Eigenschaften vom gewählten Dokument auf die anderen übertragen werden sollen.
        ''' </summary>
        Public ReadOnly Property CanCopyProperties As Boolean
            Get
                ' Copying needs a source and at least one other document, e.g. 2 documents pass
                ' while 1 does not.
                Return IsDocumentSelected AndAlso _documents.Count > 1
            End Get
        End Property

        ''' <summary>
        ''' kopiert Eigenschaften vom gewählten Dokument auf die anderen.
        ''' </summary>
        Public Sub CopyPropertiesFromSelectedDocumentToOthers()
            If CanCopyProperties Then
                ' Except uses Document's equality to leave out the selected document; every other
                ' one receives its assignment data through UpdateAssignmentData.
                Dim others = _documents.Except({_selectedDocument})
                For Each document In others
                    document.UpdateAssignmentData(_selectedDocument)
                Next
            End If

            ' Raised even when CanCopyProperties was False and nothing was copied; the updated
            ' documents are not passed to MarkAsChanged here.
            OnDocumentsChanged()

        End Sub

        ''' <summary>
        ''' Deletes a document's local source file by looking up its origin file's Id in
        ''' _localLoadedFiles, which only GetLocalFilesAsync fills, and only if that file was found
        ''' when read. A document whose origin Id has no entry is left alone.
        ''' </summary>
        Private Sub TryRemoveLocalOriginFile(document As Document)
            If document IsNot Nothing Then
                If document.OriginFile IsNot Nothing Then
                    Dim f = _localLoadedFiles.FirstOrDefault(Function(s) s.Id = document.OriginFile.Id)
                    If f IsNot Nothing AndAlso f.Found Then
                        _commands?.GetFileIOAdapter()?.Delete(f.Path)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Liefert oder legt fest ob die eine Kategorie/Gruppe selektiert kann.
        ''' </summary>
        Public ReadOnly Property CanSelectCategoryGroup As Boolean
            Get
                Return _commands?.EditCategoryGroupCommand() IsNot Nothing AndAlso IsDocumentSelected
            End Get
        End Property

        ''' <summary>
        ''' Selektiert eine Kategorie/Gruppe.
        ''' </summary>
        Public Sub SelectCategoryGroupCommand()
            If CanSelectCategoryGroup Then

                ' Item1 of the result is the category and Item2 the group; a Nothing result leaves
                ' the document unchanged.
                Dim categoryGroup = _commands?.EditCategoryGroupCommand()?.GetCategoryAndGroup(KategorieTypen.Dokumente, GruppeTypen.Dokumente, False, False)

                If categoryGroup IsNot Nothing Then

                    With _selectedDocument
                        .CategoryColor = categoryGroup.Item1.Color
                        .CategoryName = categoryGroup.Item1.Name
                        .CategoryShortname = categoryGroup.Item1.ShortName
                        .CategoryUID = categoryGroup.Item1.CategoryUID

                        .GroupColor = categoryGroup.Item2.Color
                        .GroupName = categoryGroup.Item2.Name
                        .GroupShortname = categoryGroup.Item2.ShortName
                        .GroupUID = categoryGroup.Item2.GroupUID
                    End With
                    ' OnDocumentChanged announces the combined name; the two single names are
                    ' announced separately because their getters read the fields just overwritten.
                    OnDocumentChanged(NameOf(DocumentCategoryGroupName))
                    OnPropertyChanged(NameOf(DocumentCategoryName))
                    OnPropertyChanged(NameOf(DocumentGroupName))
                End If

                Exit Sub

            Else
                ' Reached when the command is missing or when no document is selected; both cases
                ' are passed to the exception handler with an ArgumentNullException naming the
                ' command.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.CommandNotSet, New ArgumentNullException(NameOf(IDocumentCommandsFactory.EditCategoryGroupCommand)), NameOf(SelectCategoryGroupCommand))
            End If
        End Sub

        ''' <summary>
        ''' Liefert oder legt fest ob eine Basefolder gesetzt werden kann.
        ''' </summary>
        Public ReadOnly Property CanSelectBasefolder As Boolean
            Get
                Return _commands?.GetSelectBasefolderCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Ruft den Dialog auf um einen Basefolder zu finden.
        ''' </summary>
        Public Sub SelectBasefolder()
            If CanSelectBasefolder Then
                ' Same update as HandleSelectedBasefolderChanged, but the base folder comes from a
                ' dialog command instead of the BaseFolders list, whose own selection is not
                ' changed here.
                Dim basefolder = _commands?.GetSelectBasefolderCommand()?.SelectBasefolder()

                If basefolder IsNot Nothing AndAlso IsDocumentSelected Then
                    With _selectedDocument
                        .BasefolderName = basefolder.Name
                        .BasefolderPath = basefolder.LocalPath
                        .BasefolderUID = basefolder.BaseFolderUID
                    End With
                    OnDocumentChanged(NameOf(DocumentBasefoldername))
                    TryLoadRootfolderAsync()
                End If

            Else
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.CommandNotSet, New ArgumentNullException(NameOf(IDocumentCommandsFactory.GetSelectBasefolderCommand)), NameOf(SelectBasefolder))
            End If

        End Sub

        Private _rootFolder As IDirectory

        ''' <summary>
        ''' Holds every file read from disk by GetLocalFilesAsync, so TryRemoveLocalOriginFile can
        ''' map a document back to its local path by Id.
        ''' </summary>
        Private _localLoadedFiles As New List(Of LocalFile)

        ''' <summary>
        ''' Liefert oder legt fest ob ein Passwort gesetzt, geändert oder gelöscht werden kann.
        ''' </summary>
        Public ReadOnly Property CanSetPassword As Boolean
            Get
                Return _commands?.GetGetHashedPasswordCommand() IsNot Nothing AndAlso IsDocumentSelected
            End Get
        End Property

        ''' <summary>
        ''' Fragt ein Passwort ab.
        ''' </summary>
        Public Sub SetPassword()
            If CanSetPassword Then
                ' The command's result is stored on the document as returned; an empty or
                ' whitespace result keeps the old password, so this path cannot clear a password.
                Dim pw = _commands.GetGetHashedPasswordCommand().GetNewPassword()
                If Not String.IsNullOrWhiteSpace(pw) Then
                    _selectedDocument.Password = pw
                    OnDocumentChanged(NameOf(DocumentPassword))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Initialisiert die Dokumente, den Rootfolder und die Basefolder.
        ''' </summary>
        Public Async Function Initialize() As Task

            'Feststellen welcher Ordner (Anhangsfolder) den Anhängen zugeorndet wird.
            Await LoadLinkSubfolder()

            'Lokale Dokumente und BaseFolders laden.
            Await AddDocumentsAsync((Await GetFilesFromPreset()))

            ' Order matters: the link subfolder must be known before the root path is built, and
            ' the root folder needs a selected document with a base folder, which adding the
            ' preset files provides by selecting the first new one; with no preset files this call
            ' just returns.
            Await LoadRootfolderAsync()

            ' The base folder list does not depend on the selection, so it is loaded last.
            Await BaseFolders.LoadBasefoldersAsync()
        End Function

        ''' <summary>
        ''' Feststellen welcher Ordner (Anhangsfolder) den Anhängen zugeorndet wird.
        ''' </summary>
        Private Async Function LoadLinkSubfolder() As Task
            ' Without the command LinkSubfolder stays Nothing, and the root folder becomes the
            ' base folder's local path alone.
            If _commands?.GetAttachmentLinkFolderCommand() Is Nothing Then Exit Function
            ' The lookup runs on a worker thread; LinkSubfolder is assigned after the await and
            ' raises PropertyChanged.
            LinkSubfolder = Await Task.Factory.StartNew(Function() _commands?.GetAttachmentLinkFolderCommand()?.GetAttachmentLinkFolder(_linkUID, _linkTyp))
        End Function

        Private Async Function GetRootFolderAsync() As Task(Of String)

            ' An empty string tells LoadRootfolderAsync that no folder can be built; that is the
            ' case with no selection or a selection without BasefolderUID.
            If Not IsDocumentSelected OrElse Not _selectedDocument.BasefolderUID.HasValue Then Return String.Empty

            Dim baseFolder = Await Task.Factory.StartNew(Function()
                                                             Return _commands?.GetBasefolderCommand()?.GetBaseFolder(_selectedDocument.BasefolderUID.Value)
                                                         End Function)
            ' Also empty when the base folder is not found or has no local path available.
            If baseFolder Is Nothing OrElse Not baseFolder.LocalPathAvailable Then Return String.Empty

            'Answ+bindungsFolder eines Basefolders kann nicht ermittelt werden, da dieser herst+ndig (beim Anlegen) hinzugef+gt wird.
            'Aufgrund der Möglichkeit von Unterordnern ist keine Validierung möglich.
            If String.IsNullOrWhiteSpace(_linkSubfolder) Then Return baseFolder.LocalPath

            'Andernfalls wird der Ordner aus dem BasefolderLocalFolderPath und Answ+bindungsFolder zusammengebaut.
            Return Path.Combine(baseFolder.LocalPath, _linkSubfolder)
        End Function

        ''' <summary>
        ''' An Async Sub lets event handlers and methods start the reload without awaiting it;
        ''' callers cannot observe its completion.
        ''' </summary>
        Private Async Sub TryLoadRootfolderAsync()
            Await LoadRootfolderAsync()
        End Sub

        Private Async Function LoadRootfolderAsync() As Task

            ' Checked before the Try block, so an early exit leaves BusyOperations and the loading
            ' state untouched.
            If Not IsDocumentSelected OrElse Not _selectedDocument.BasefolderUID.HasValue Then Exit Function

            Try
                ' The counter is raised inside Try so that Finally lowers it again on every path,
                ' including exceptions.
                BusyOperations += 1
                LNS_StartLoading(Function(s) s.ReportProgressLoadingFolders)

                'Ermittelung des Rootfolders

                Dim localBaseFolderPath = Await GetRootFolderAsync()

                If Not String.IsNullOrWhiteSpace(localBaseFolderPath) Then

                    ' Building the LocalDirectory is moved to a worker thread; afterwards
                    ' RootFolder and HasRootFolder are announced together.
                    _rootFolder = Await Task.Factory.StartNew(Function() As LocalDirectory
                                                                  Return New LocalDirectory(localBaseFolderPath, True, Nothing)
                                                              End Function)
                    OnPropertyChanged(NameOf(RootFolder))
                    OnPropertyChanged(NameOf(HasRootFolder))

                End If

            Catch e As Exception
                HandleException(e, Function(s) s.ErrorLoadingFolders)
            Finally
                BusyOperations -= 1
                LNS_EndLoading()
            End Try

        End Function

        ''' <summary>
        ''' All add paths end here. An Exit Function inside Try still runs Finally, so early returns
        ''' keep BusyOperations and the loading state balanced.
        ''' </summary>
        Private Async Function AddDocumentsAsync(files As IEnumerable(Of IFile)) As Task

            Try
                BusyOperations += 1
                LNS_StartLoading(Function(s) s.ReportProgressCreatingFile)

                ' A files value of Nothing, as from the DoNothing preset or a missing file IO
                ' adapter, ends here without changing anything.
                If Not CanAddFiles OrElse files Is Nothing Then Exit Function

                Dim defaultBasefolder As BaseFolder
                Dim defaultcategory As Models.Common.Category
                Dim currentEmploymentUID As Guid?
                Dim defaultgroup As Group

                ' Defaults are read on a worker thread: the category and group with the lowest
                ' SortId, and the base folder with the lowest Number among those
                ' GetBaseFolders(False) returns, e.g. folders numbered 3 and 1 give the one
                ' numbered 1.
                Dim defaultValues As Tuple(Of Models.Common.Category, Group, BaseFolder) = Await Task.Factory.StartNew(Function()

                                                                                                                           Dim cat As Models.Common.Category = (From s In _repository.Categorys.GetCategories(KategorieTypen.Dokumente, False) Order By s.SortId).FirstOrDefault

                                                                                                                           Dim gro As Models.Common.Group = (From s In _repository.Groups.GetGroups(GruppeTypen.Dokumente, False) Order By s.SortId).FirstOrDefault

                                                                                                                           Dim bas As BaseFolder = _commands?.GetBasefolderCommand()?.GetBaseFolders(False)?.OrderBy(Function(s) s.Number)?.FirstOrDefault()

                                                                                                                           Return Tuple.Create(cat, gro, bas)

                                                                                                                       End Function)

                defaultcategory = defaultValues.Item1
                defaultgroup = defaultValues.Item2
                defaultBasefolder = defaultValues.Item3

                currentEmploymentUID = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
                ' Without any base folder no document is created; the localized message goes to
                ' the exception handler instead of throwing.
                If defaultBasefolder Is Nothing Then
                    _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.CantAddDocumentBecauseNoBasefoldersAvailable, New ArgumentNullException("defaultBasefolder"), NameOf(AddDocumentsAsync))
                    Exit Function
                End If

                ' Each file becomes one Document with a new Guid, today's date, visibility
                ' Nur_Clerk, the constructor's link key and type, and the file itself as
                ' OriginFile. A missing category or group leaves its UID Nothing and its color -1,
                ' which the getters above show as the localized no-category or no-group text.
                ' CreatorUID reads .Value, which CanAddFiles checked to be present.
                Dim newDocuments As List(Of Document) = (From file In files
                                                         Select New Document With {
                                                             .BasefolderName = defaultBasefolder.Name,
                                                             .BasefolderPath = defaultBasefolder.LocalPath,
                                                             .BasefolderStoreType = defaultBasefolder.StoreType,
                                                             .BasefolderUID = defaultBasefolder.BaseFolderUID,
                                                             .CategoryColor = If(defaultcategory?.Color, -1),
                                                             .CategoryName = defaultcategory?.Name,
                                                             .CategoryShortname = defaultcategory?.ShortName,
                                                             .CategoryUID = defaultcategory?.CategoryUID,
                                                             .CreatorUID = currentEmploymentUID.Value,
                                                             .CreatedAt = Date.Today,
                                                             .Data = file.Data,
                                                             .DocumentType = Dokumenttypen.None,
                                                             .Id = Guid.NewGuid,
                                                             .Extension = file.Extension,
                                                             .Filename = file.Filename,
                                                             .GroupColor = If(defaultgroup?.Color, -1),
                                                             .GroupName = defaultgroup?.Name,
                                                             .GroupShortname = defaultgroup?.ShortName,
                                                             .GroupUID = defaultgroup?.GroupUID,
                                                             .LinkType = _linkTyp,
                                                             .LinkUID = _linkUID,
                                                             .Name = file.Name,
                                                             .Visibility = Sichtbarkeitslevel.Nur_Clerk,
                                                             .OriginFile = file
                                                         }).ToList

                ' Each document goes into Attachments, which SaveAsync later commits, and into the
                ' visible collection.
                For Each d In newDocuments
                    _repository.Attachments.Add(d)
                    _documents.Add(d)
                Next

                ' Selects the first document of this batch, not of the whole list; an empty files
                ' sequence yields Nothing and so clears the selection.
                SelectedDocument = newDocuments.FirstOrDefault
            Catch e As Exception
                HandleException(e, Function(s) s.ErrorAddingDocument)
            Finally
                BusyOperations -= 1
                LNS_EndLoading()
            End Try

        End Function

        Private Async Function GetFilesFromPreset() As Task(Of IEnumerable(Of IFile))
            ' Streams are returned as they are, paths are read from disk first, and DoNothing
            ' returns Nothing, which AddDocumentsAsync treats as nothing to add.
            Select Case _initializationTyp
                Case InitializationTyp.CreateFilesFromStreams
                    Return _fileStreams
                Case InitializationTyp.CreateFilesFromPath
                    Return Await GetLocalFilesAsync(_files)
                Case Else
                    Return Nothing
            End Select
        End Function


        Private Async Function GetLocalFilesAsync(files As IEnumerable(Of String)) As Task(Of IEnumerable(Of IFile))

            ' Without a file IO adapter the result is Nothing and nothing is recorded in
            ' _localLoadedFiles.
            If _commands?.GetFileIOAdapter() Is Nothing Then Return Nothing
            Dim localFiles As IList(Of LocalFile) = Await Task.Factory.StartNew(Function() _commands?.GetFileIOAdapter()?.Read(files))
            ' Recording the loaded files lets SaveAsync delete their local copies later when
            ' RemoveExistingFile is set.
            _localLoadedFiles.AddRange(localFiles)
            Return localFiles
        End Function

        ''' <summary>
        ''' Public entry for paths; Count enumerates the sequence once for the empty check before
        ''' GetLocalFilesAsync reads it again.
        ''' </summary>
        Public Async Function AddDocumentsAsync(files As IEnumerable(Of String)) As Task
            Try
                BusyOperations += 1

                ' A Nothing or empty path list returns at once; Finally still lowers the counter.
                If files Is Nothing OrElse files.Count = 0 Then Exit Function

                Dim loadedFiles = Await GetLocalFilesAsync(files)


                ' The IFile overload raises BusyOperations again, so the counter stands at 2 while
                ' both run.
                Await AddDocumentsAsync(loadedFiles)

            Catch e As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorAddingDocument, e, NameOf(AddDocumentsAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Public entry for a single stream file; it is wrapped in a one-element array for the
        ''' IFile overload.
        ''' </summary>
        Public Async Function AddDocumentAsync(file As StreamFile) As Task
            Try
                BusyOperations += 1
                If file Is Nothing Then Exit Function
                Await AddDocumentsAsync(New IFile() {file})
            Catch e As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorAddingDocument, e, NameOf(AddDocumentAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Speichert die Dokumente in ihrer Basisfolder.
        ''' </summary>
        Public Async Function SaveAsync() As Task
            Try
                BusyOperations += 1
                ' Without a document IO adapter nothing is saved and no message is shown.
                If Not CanSaveDocuments Then Exit Function

                Dim notCompletetedDocuments As New List(Of Document)

                ' The whole save loop and the single SaveChanges run on one worker thread;
                ' notCompletetedDocuments is only read after the await.
                Await (Task.Factory.StartNew(Sub()

                                                 For Each d In _documents
                                                     Dim success As Boolean? = _commands.GetDocumentIOAdapter()?.Save(d)

                                                     ' With a Boolean?, a Nothing result makes this
                                                     ' condition Nothing, which If treats as False, so
                                                     ' only an explicit False enters this branch and a
                                                     ' Nothing result goes on to the ElseIf.
                                                     If Not success Then
                                                         ' Failed documents are collected for the message and
                                                         ' deleted from Attachments so SaveChanges does not
                                                         ' store their records; they stay in the visible
                                                         ' list.
                                                         notCompletetedDocuments.Add(d)
                                                         'Von dieser Basisfolder versuchen zu lösen.
                                                         _repository.Attachments.Delete(d)
                                                     ElseIf _removeExistingFile Then
                                                         'Lokale Daten entfernen.
                                                         TryRemoveLocalOriginFile(d)
                                                     End If

                                                 Next

                                                 ' One SaveChanges commits the new documents, edits
                                                 ' and the deletions of failed documents together,
                                                 ' after every document was tried.
                                                 _repository.Attachments.SaveChanges()

                                             End Sub))

                ' Failures are reported together by filename, e.g. 2 of 5 failing gives one
                ' message listing those 2 filenames.
                If notCompletetedDocuments.Count > 0 Then
                    _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.FollowingDocumentsCouldNotBeSaved(notCompletetedDocuments.Select(Function(s) s.Filename)))
                End If

            Catch ex As Exception
                ' An exception from the loop or from SaveChanges lands here; the list of failed
                ' documents is then not reported.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSavingDocuments, ex, NameOf(SaveAsync))
            Finally
                BusyOperations -= 1
            End Try

        End Function
    End Class

End Namespace
