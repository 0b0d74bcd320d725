' Creates a feed entry from presets, optionally through a late-saving command, or edits one by id;
' a component interface supplies the command.
Imports Models.Feeds
Imports ViewModels.Repositories

Namespace Feeds.Commands
	Public Interface IFeedEntryCommand

		Function CreateFeed(presets As CreateFeedPresets, Optional lateSaver As ILateSavingCommand = Nothing) As Boolean

		Function EditFeed(id As Guid) As Boolean

	End Interface

	Public Interface IFeedEntryCommandComponent
		Function GetFeedEntryCommand() As IFeedEntryCommand
	End Interface
End Namespace
