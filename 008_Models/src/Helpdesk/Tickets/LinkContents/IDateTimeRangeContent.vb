Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents data of a date and time range
    ''' </summary>
    Public Interface IDateTimeRangeContent

        ''' <summary>
        ''' When the range starts.
        ''' </summary>
        Property From() As Date

        ''' <summary>
        ''' When the range ends.
        ''' </summary>
        Property Until() As Date 

    End Interface
End Namespace
