Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents data of a time duration.
    ''' </summary>
    Public Interface IDurationContent
        ''' <summary>
        ''' Starts it?
        ''' </summary>
        Property From() As Date?

        ''' <summary>
        ''' Ends it?
        ''' </summary>
        Property Until() As Date?

        ''' <summary>
        ''' Is the active and not completed yet?
        ''' </summary>
        ReadOnly Property IsOpen() As Boolean

        ''' <summary>
        ''' How long?
        ''' </summary>
        ReadOnly Property Duration() As TimeSpan

    End Interface
End Namespace
