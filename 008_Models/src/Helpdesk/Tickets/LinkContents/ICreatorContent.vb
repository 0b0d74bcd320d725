Namespace Helpdesk.Tickets.LinkContents
    ''' <summary>
    ''' Represents informations that are used to generate informations needed
    ''' assigning something to another object. Means, that the informations
    ''' represent the link between the two objects. In this case the creator
    ''' assigned the context was created.
    ''' </summary>
    Public Interface ICreatorContent

        ''' <summary>
        ''' The creators id.
        ''' </summary>
        Property CreatorId() As Guid

        ''' <summary>
        ''' The creators name.
        ''' </summary>
        Property CreatorName() As String

        ''' <summary>
        ''' The creators shortname.
        ''' </summary>
        Property CreatorShortname() As String

        ''' <summary>
        ''' The date and time the link has been created.
        ''' </summary>
        Property CreatedAt() As Date
    End Interface
End Namespace
