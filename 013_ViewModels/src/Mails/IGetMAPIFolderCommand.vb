' Returns the available MAPI folders as a list.
Imports Models.Mails

Namespace Mails
	Public Interface IGetMAPIFolderCommand
		Function GetFolders() As IList(Of MAPIFolder)
	End Interface
End Namespace
