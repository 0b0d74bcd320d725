Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for an editor.
    ''' </summary>
    Public Interface IEditorContent

        ''' <summary>
        ''' The id of the editor.
        ''' </summary>
        Property EditorId() As Guid?

        ''' <summary>
        ''' The name of the editor.
        ''' </summary>
        Property EditorName() As String

        ''' <summary>
        ''' The shortname of the editor.
        ''' </summary>
        Property EditorShortname() As String

    End Interface
End Namespace
