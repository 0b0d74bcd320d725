' Lists mail ids on a server, optionally given the ids already known, fetches mails by id, and
' checks whether the server is reachable.
Imports Models.Mails

Namespace Mails
	Public Interface IInboxClient

		Function ReceiveMails(ids As IEnumerable(Of Guid), server As MailServer) As IEnumerable(Of MailBase)

		Function ReceiveMailIds(server As MailServer, Optional existing As IEnumerable(Of Guid) = Nothing) As IEnumerable(Of Guid)

		Function CanReachServer(server As MailServer) As Boolean

	End Interface
End Namespace
