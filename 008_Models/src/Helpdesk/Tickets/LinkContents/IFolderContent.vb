Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a folder.
    ''' </summary>
    Public Interface IFolderContent

        ''' <summary>
        ''' The id of the folder.
        ''' </summary>
        Property FolderId() As Guid

        ''' <summary>
        ''' The shortname of the folder.
        ''' </summary>
        Property FolderShortname() As String

    End Interface
End Namespace
