' Repository for QuickMessage. It extends BaseRepository(Of QuickMessage) and declares Add and
' ClearChanges for messages.
Imports HumanResourcesEnums
Imports ExtensionMethods

Namespace Messages
    ''' <summary>
    ''' Das Repository für Anstellungs-Nachrichten.
    ''' </summary>
    Public Interface IQuickMessagesRepository
        Inherits BaseRepository(Of QuickMessage)
        Sub Add(ByVal message As QuickMessage)
        Sub ClearChanges()
    End Interface
End Namespace
