Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a context.
    ''' </summary>
    Public Interface IContextContent

        ''' <summary>
        ''' The id of the context.
        ''' </summary>
        Property ContextId() As Guid?

        ''' <summary>
        ''' The shortname of the context. 
        ''' </summary>
        Property ContextShortname() As String

    End Interface
End Namespace
