Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a state.
    ''' </summary>
    Public Interface IStateContent

        ''' <summary>
        ''' The id of the state.
        ''' </summary>
        Property StateId() As Guid?

        ''' <summary>
        ''' The color of the state.
        ''' </summary>
        Property StateColor() As Integer

        ''' <summary>
        ''' The icon file content of the state.
        ''' </summary>
        Property StateIcon() As Byte()
    End Interface
End Namespace
