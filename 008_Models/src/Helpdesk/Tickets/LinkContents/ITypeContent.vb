Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are needed for a type.
    ''' </summary>
    Public Interface ITypeContent

        ''' <summary>
        ''' The id of the type.
        ''' </summary>
        Property TypeId() As Guid?

        ''' <summary>
        ''' The icon file content of the type.
        ''' </summary>
        Property TypeIcon() As Byte()
    End Interface
End Namespace
