' Shows a feed by id; an optional callback that takes a Guid handles answers.
Imports Models.Feeds

Namespace Feeds.Commands
	Public Interface IShowFeedCommand

		Sub ShowFeed(id As Guid, Optional createAnswerCallback As Action(Of Guid) = Nothing)

	End Interface
End Namespace
