Imports System.Collections.ObjectModel
Imports HumanResourcesEnums
Imports Models.Feeds
Imports Models.Solrotro
Imports ViewModels.Common.Commands
Imports ViewModels.CustomerManagement
Imports ViewModels.Feeds.Commands
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Notes
Imports ViewModels.Services
Imports ViewModels.Tasks

Namespace Feeds
    ''' <summary>
    ''' Base of the feed lists: holds the repository, the user's employment, the services and the
    ''' commands, the loaded feeds, and creates a feed from the presets its subclass gives.
    ''' </summary>
    Public MustInherit Class FeedsViewModelBase
        Inherits ViewModelBase

        Protected _repository As ISolrotroUnitOfWork
        Protected _employmentUID As Guid
        Protected _exceptionHandler As IExceptionHandler
        Protected _localizationService As IViewModelStringsService
        Protected _loadingNotificationService As ILoadingNotificationService
        Protected _programId As ProgrammIds
        Protected _feedEntryCommand As IFeedEntryCommand
        Protected _editTaskCommand As IEditTaskCommand
        Protected _editMeetingCommand As IEditMeetingCommand
        Protected _editCustomerCommand As IEditCustomerCommand
        Protected _editCustomerProjectCommand As IEditCustomerProjectCommand
        Protected _editStickersCommand As IEditStickersCommand
        Protected _editNotesCommand As IEditLinkedNotesCommand
        Protected _showFeedCommand As IShowFeedCommand

        Protected Sub New(repository As ISolrotroUnitOfWork, exceptionHandler As IExceptionHandler, localizationService As IViewModelStringsService, employmentUID As Guid, programId As ProgrammIds,
                          feedEntryCommand As IFeedEntryCommand, editTaskCommand As IEditTaskCommand, editMeetingCommand As IEditMeetingCommand,
                          editCustomerCommand As IEditCustomerCommand, editCustomerProjectCommand As IEditCustomerProjectCommand,
                          editStickersCommand As IEditStickersCommand, editNotesCommand As IEditLinkedNotesCommand, showFeedCommand As IShowFeedCommand,
                          loadingNotificationService As ILoadingNotificationService)
            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _employmentUID = employmentUID
            _programId = programId
            _feedEntryCommand = feedEntryCommand
            _editTaskCommand = editTaskCommand
            _editMeetingCommand = editMeetingCommand
            _editCustomerCommand = editCustomerCommand
            _editCustomerProjectCommand = editCustomerProjectCommand
            _editStickersCommand = editStickersCommand
            _editNotesCommand = editNotesCommand
            _showFeedCommand = showFeedCommand
            _loadingNotificationService = loadingNotificationService
        End Sub

        ''' <summary>
        ''' Raised with the feed's id when the user's read mark for it was created.
        ''' </summary>
        Public Event ReadMarkCreated(feedId As Guid)

        Private _feeds As ObservableCollection(Of Feed)
        Public Property Feeds As ObservableCollection(Of Feed)
            Get
                Return _feeds
            End Get
            Set(value As ObservableCollection(Of Feed))
                If Not Object.Equals(_feeds, value) Then
                    _feeds = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The presets of a new feed: the object the list is linked to.
        ''' </summary>
        Protected MustOverride Function GetNewFeedData() As CreateFeedPresets

        Public ReadOnly Property CanCreateFeed As Boolean
            Get
                Return _feedEntryCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Opens the feed entry with the subclass's presets; True when a feed was created.
        ''' </summary>
        Public Function CreateFeed() As Boolean
            If Not CanCreateFeed Then Return False
            Return _feedEntryCommand.CreateFeed(GetNewFeedData())
        End Function

    End Class
End Namespace
