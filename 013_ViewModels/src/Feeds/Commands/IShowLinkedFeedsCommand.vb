' Shows the feeds linked to the object with the given link type and id.
Imports Models.Feeds

Namespace Feeds.Commands
	Public Interface IShowLinkedFeedsCommand

		Sub ShowFeeds(linkType As LinkTypes, linkUID As Guid)

	End Interface
End Namespace
